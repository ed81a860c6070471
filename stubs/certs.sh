#!/usr/bin/env bash
# Stand-in for the download hosts' certificates: makes a CA of its own and, signed by it, a
# certificate for download.microsoft.com and downloads.example in DIR/host.pfx (no password), and
# makes Mono trust that CA for a program run with XDG_CONFIG_HOME=DIR/config. Nothing outside DIR
# is changed. Usage: stubs/certs.sh DIR
set -eu
cd "$1"
openssl req -x509 -newkey rsa:2048 -nodes -keyout ca.key -out ca.pem -days 2 -subj "/CN=MelviDor stand-in CA" 2>/dev/null
openssl req -newkey rsa:2048 -nodes -keyout host.key -out host.csr -subj "/CN=downloads.example" 2>/dev/null
openssl x509 -req -in host.csr -CA ca.pem -CAkey ca.key -CAcreateserial -out host.pem -days 2 2>/dev/null \
  -extfile <(echo "subjectAltName=DNS:download.microsoft.com,DNS:downloads.example")
openssl pkcs12 -export -out host.pfx -inkey host.key -in host.pem -passout pass: -legacy
XDG_CONFIG_HOME="$1/config" cert-sync --user ca.pem >/dev/null
