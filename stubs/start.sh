#!/usr/bin/env bash
# Starts the stand-ins in the background (see README). The time server answers for the host name
# fixed in RenmeBex, so this adds a hosts entry for it and needs root for port 80.
cd "$(dirname "$0")/.."
grep -q "license.vendor.example" /etc/hosts || echo "127.0.0.1 license.vendor.example" >> /etc/hosts
dotnet build stubs/StandIns/StandIns.csproj -nologo -v q >/dev/null || exit 1
nohup mono stubs/StandIns/bin/Debug/net48/StandIns.exe stubs/update > /tmp/standins.log 2>&1 &
for i in $(seq 100); do (echo > /dev/tcp/127.0.0.1/8701) 2>/dev/null && exit 0; sleep 0.2; done
echo "stand-ins did not start" >&2; exit 1
