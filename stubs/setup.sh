#!/usr/bin/env bash
# The host's setup for the program, its tests and its stand-ins (run as root): Debian's packages
# (openbox: a window manager under Xvfb, so that a window can be minimized; trayer: a tray beside
# it, where the tray icon docks; xdotool for the tests), the Run key that Dialog1 opens (Mono keeps
# HKLM under /etc/mono/registry), the names the code calls mapped to 127.0.0.1, and a certificate
# for the two web services' HTTPS names (sms.voip-provider.example, cp.softphone-vendor.example)
# that Mono trusts.
set -eu
need=""
for p in mono-complete xvfb xauth openbox trayer xdotool kamailio gcc openssl ca-certificates iproute2; do
    dpkg -s "$p" >/dev/null 2>&1 || need="$need $p"
done
if [ -n "$need" ]; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y --no-install-recommends $need
fi
mkdir -p /etc/mono/registry/LocalMachine/software/microsoft/windows/currentversion/run
for name in voip-provider.example cp.softphone-vendor.example sms.voip-provider.example softphone-vendor.example; do
    grep -q "[[:space:]]$name\$" /etc/hosts || echo "127.0.0.1 $name" >> /etc/hosts
done
# The key stays on this machine, outside the checkout, so every checkout serves the one certificate
# that Mono was told to trust.
pfx=/usr/local/share/evrovik/web.pfx
cert=/usr/local/share/ca-certificates/evrovik-web.crt
if [ ! -f "$pfx" ] || [ ! -f "$cert" ]; then
    tmp=$(mktemp -d)
    openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=EvroVik web stand-in" \
        -addext "subjectAltName=DNS:sms.voip-provider.example,DNS:cp.softphone-vendor.example" -keyout "$tmp/key.pem" -out "$tmp/cert.pem"
    mkdir -p "$(dirname "$pfx")"
    openssl pkcs12 -export -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1 -passout pass: -inkey "$tmp/key.pem" -in "$tmp/cert.pem" -out "$pfx"
    cp "$tmp/cert.pem" "$cert"
    update-ca-certificates --fresh
    rm -rf "$tmp"
fi
