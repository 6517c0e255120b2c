#!/usr/bin/env bash
# For the stand-in of the profiler web services (stubs/ProfilerServices): makes a certificate for
# localhost, trusts it system-wide (Mono too) and places it for Mono's HttpListener on PORT. A
# certificate already in place is kept, so that the script can run again.
# Usage, as root: bash stubs/make-cert.sh [PORT]   (18443 by default, as in src/App.config)
set -euo pipefail
port="${1:-18443}"
listener="${XDG_CONFIG_HOME:-$HOME/.config}/.mono/httplistener"
trusted=/usr/local/share/ca-certificates/profiler-services-localhost.crt
if [ ! -f "$listener/$port.cer" ] || [ ! -f "$listener/$port.pvk" ] || [ ! -f "$trusted" ]; then
  work="$(mktemp -d)"
  trap 'rm -rf "$work"' EXIT
  # Mono's TLS writes the key's private numbers at full width, and refuses a key where one of
  # them has a leading zero byte; such a key is made again.
  until openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=localhost" \
      -addext "subjectAltName=DNS:localhost" -keyout "$work/key.pem" -out "$work/cert.pem" 2>/dev/null &&
    openssl rsa -in "$work/key.pem" -traditional 2>/dev/null | openssl asn1parse | awk -F: '/INTEGER/ { n[++i] = length($NF) }
      END { exit !(n[4] == 512 && n[5] == 256 && n[6] == 256 && n[7] == 256 && n[8] == 256 && n[9] == 256) }'; do :; done
  mkdir -p "$listener"
  openssl x509 -in "$work/cert.pem" -outform DER -out "$listener/$port.cer"
  openssl rsa -in "$work/key.pem" -outform PVK -pvk-none -out "$listener/$port.pvk" 2>/dev/null
  # Mono's store sync drops an older certificate of the same name after adding the new one, so the
  # older one goes first.
  rm -f "$trusted"
  update-ca-certificates >/dev/null
  cp "$work/cert.pem" "$trusted"
fi
update-ca-certificates >/dev/null
