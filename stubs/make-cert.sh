#!/usr/bin/env bash
# For the stand-in of the profiler web services (stubs/ProfilerServices): makes a certificate for
# localhost, trusts it system-wide (Mono too) and places it for Mono's HttpListener on PORT.
# Usage, as root: bash stubs/make-cert.sh [PORT]   (18443 by default, as in src/App.config)
set -euo pipefail
port="${1:-18443}"
listener="${XDG_CONFIG_HOME:-$HOME/.config}/.mono/httplistener"
work="$(mktemp -d)"
trap 'rm -rf "$work"' EXIT
openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=localhost" \
  -addext "subjectAltName=DNS:localhost" -keyout "$work/key.pem" -out "$work/cert.pem" 2>/dev/null
mkdir -p "$listener"
openssl x509 -in "$work/cert.pem" -outform DER -out "$listener/$port.cer"
openssl rsa -in "$work/key.pem" -outform PVK -pvk-none -out "$listener/$port.pvk" 2>/dev/null
cp "$work/cert.pem" /usr/local/share/ca-certificates/profiler-services-localhost.crt
update-ca-certificates >/dev/null
