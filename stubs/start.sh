#!/usr/bin/env bash
# Starts the stand-in for dradeno.net on this machine (as root; safe to run twice): points the host name at
# 127.0.0.1, makes a local CA and a certificate for dradeno.net that Mono trusts and serves on 443 (made once for
# the user, in ~/.config/dradeno-stubs: Mono files a CA under its name), builds the server and installer stand-ins
# and starts the server in the background. Its process id: stubs/local/server.pid
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
local=$here/local
certs=~/.config/dradeno-stubs
mkdir -p "$local" "$certs"
grep -q '^127\.0\.0\.1[[:space:]]\+dradeno\.net$' /etc/hosts || echo '127.0.0.1 dradeno.net' >> /etc/hosts
if [ ! -f "$certs/cert.pem" ]; then
  openssl req -x509 -newkey rsa:2048 -nodes -days 365 -subj '/CN=Local test CA' -keyout "$certs/ca.key" -out "$certs/ca.pem" 2>/dev/null
  openssl req -newkey rsa:2048 -nodes -subj '/CN=dradeno.net' -keyout "$certs/key.pem" -out "$certs/cert.csr" 2>/dev/null
  openssl x509 -req -days 365 -in "$certs/cert.csr" -CA "$certs/ca.pem" -CAkey "$certs/ca.key" -CAcreateserial \
    -extfile <(printf 'subjectAltName=DNS:dradeno.net') -out "$certs/cert.pem" 2>/dev/null
fi
cert-sync --user "$certs/ca.pem" >/dev/null
listener=~/.config/.mono/httplistener
mkdir -p "$listener"
openssl x509 -in "$certs/cert.pem" -outform DER -out "$listener/443.cer"
openssl rsa -in "$certs/key.pem" -outform PVK -pvk-none -out "$listener/443.pvk" 2>/dev/null
dotnet build -v q -nologo "$here/Setup"
dotnet build -v q -nologo "$here/Server"
if [ -f "$local/server.pid" ]; then kill "$(cat "$local/server.pid")" 2>/dev/null || true; sleep 1; fi
mono "$here/Server/bin/Debug/net48/Server.exe" "$here/Setup/bin/Debug/net48/Setup.exe" > "$local/server.log" 2>&1 &
echo $! > "$local/server.pid"
for _ in $(seq 50); do
  curl -sf --cacert "$certs/ca.pem" -o /dev/null https://dradeno.net/downloadmanager/start.php && exit 0
  sleep 0.2
done
echo "the server stand-in does not answer; see $local/server.log" >&2
exit 1
