#!/usr/bin/env bash
# Starts the stand-ins in the background (see README); needs root. The time server and the shop
# answer for host names fixed in RenmeBex, so this adds hosts entries for them and serves ports 80
# and 443, and it gives Debian's chromium (/etc/chromium.d) the flags to accept the shop's
# self-signed certificate and to run as root.
cd "$(dirname "$0")/.."
for host in license.vendor.example fxg.jinritemai.com; do
    grep -q " $host\$" /etc/hosts || echo "127.0.0.1 $host" >> /etc/hosts
done
mkdir -p /etc/chromium.d && cat > /etc/chromium.d/backend-stand-in-shop <<'FLAGS'
# Back end project, stubs/start.sh: accept the stand-in shop's self-signed certificate, run as root
# without the sandbox, and make no background connections on a closed network.
export CHROMIUM_FLAGS="$CHROMIUM_FLAGS --ignore-certificate-errors --no-sandbox --disable-background-networking --disable-component-update --disable-sync --no-first-run"
FLAGS
openssl req -x509 -newkey rsa:2048 -nodes -days 30 -subj /CN=fxg.jinritemai.com \
    -keyout /tmp/backend-shop-key.pem -out /tmp/backend-shop-cert.pem 2>/dev/null || exit 1
dotnet build stubs/StandIns/StandIns.csproj -nologo -v q >/dev/null || exit 1
nohup mono stubs/StandIns/bin/Debug/net48/StandIns.exe stubs/update > /tmp/standins.log 2>&1 &
nohup python3 stubs/shop/shop.py /tmp/backend-shop-cert.pem /tmp/backend-shop-key.pem > /tmp/shop.log 2>&1 &
for port in 8701 443; do
    for i in $(seq 100); do (echo > /dev/tcp/127.0.0.1/$port) 2>/dev/null && continue 2; sleep 0.2; done
    echo "stand-in on port $port did not start" >&2; exit 1
done
