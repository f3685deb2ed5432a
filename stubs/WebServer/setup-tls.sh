#!/bin/bash
# Needs root. Prepares TLS for the web-services stand-in (WebServer.exe): installs openssl,
# ca-certificates, ca-certificates-mono and hamradio-files (cty.dat) when missing, makes a CA and
# a server certificate for the five host names the program calls (in /var/lib/webserver-stub,
# kept when already there), trusts the CA (update-ca-certificates, then cert-sync for Mono),
# exports the server's PFX (/var/lib/webserver-stub/server.pfx, password "webserver") and maps
# the host names to 127.0.0.1 in /etc/hosts (idempotent).
set -euo pipefail
[ "$(id -u)" = 0 ] || { echo "setup-tls.sh: needs root" >&2; exit 1; }

NAMES="xmldata.qrz.com logbook.qrz.com clublog.org www.radio-tools.example www.country-files.com"
DIR=/var/lib/webserver-stub

missing=""
for p in openssl ca-certificates ca-certificates-mono hamradio-files; do
    dpkg -s "$p" >/dev/null 2>&1 || missing="$missing $p"
done
if [ -n "$missing" ]; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $missing
fi

mkdir -p "$DIR"
cd "$DIR"
if [ ! -f server.pfx ]; then
    san=$(printf 'DNS:%s,' $NAMES)
    openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -sha256 -subj "/CN=WebServer stand-in CA" \
        -addext "basicConstraints=critical,CA:TRUE" -addext "keyUsage=critical,keyCertSign,cRLSign" \
        -keyout ca.key -out ca.crt 2>/dev/null
    openssl req -newkey rsa:2048 -nodes -subj "/CN=xmldata.qrz.com" -keyout server.key -out server.csr 2>/dev/null
    printf 'subjectAltName=%s\nbasicConstraints=CA:FALSE\nkeyUsage=critical,digitalSignature,keyEncipherment\nextendedKeyUsage=serverAuth\n' \
        "${san%,}" > server.ext
    openssl x509 -req -in server.csr -CA ca.crt -CAkey ca.key -CAcreateserial -days 825 -sha256 \
        -extfile server.ext -out server.crt 2>/dev/null
    # 3DES/SHA1 PKCS#12: Mono cannot read OpenSSL 3's default (AES, PBKDF2).
    openssl pkcs12 -export -in server.crt -inkey server.key -certfile ca.crt -out server.pfx \
        -passout pass:webserver -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1
fi

cp ca.crt /usr/local/share/ca-certificates/webserver-stub-ca.crt
update-ca-certificates >/dev/null 2>&1
cert-sync --quiet /etc/ssl/certs/ca-certificates.crt

for name in $NAMES; do
    awk -v n="$name" '$1 == "127.0.0.1" { for (i = 2; i <= NF; i++) if ($i == n) f = 1 } END { exit !f }' /etc/hosts \
        || echo "127.0.0.1 $name" >> /etc/hosts
done
echo "setup-tls.sh: CA trusted, $DIR/server.pfx ready, host names mapped to 127.0.0.1"
