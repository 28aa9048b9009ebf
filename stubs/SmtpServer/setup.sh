#!/bin/bash
# Prepares this machine for the SMTP stand-in: a certificate for smtp.sendgrid.net that Mono trusts,
# and the name smtp.sendgrid.net pointed at this machine. Writes the certificate to $1 (a folder).
set -e
DIR=${1:-$HOME/.brasavio/smtp}
mkdir -p "$DIR"
if [ ! -f "$DIR/smtp.pfx" ]; then
    openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=smtp.sendgrid.net" \
        -addext "subjectAltName=DNS:smtp.sendgrid.net" -keyout "$DIR/smtp.key" -out "$DIR/smtp.pem" 2>/dev/null
    openssl pkcs12 -export -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1 -out "$DIR/smtp.pfx" -inkey "$DIR/smtp.key" -in "$DIR/smtp.pem" -passout pass:
fi
# Only this certificate may stand under its subject in Mono's store, or the check picks another one.
rm -f "$HOME/.config/.mono/new-certs/Trust/$(openssl x509 -hash -noout -in "$DIR/smtp.pem")".*
cert-sync --user "$DIR/smtp.pem" >/dev/null
grep -q "smtp.sendgrid.net" /etc/hosts || echo "127.0.0.1 smtp.sendgrid.net" >> /etc/hosts
