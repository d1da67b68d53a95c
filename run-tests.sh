#!/usr/bin/env bash
# Builds the whole solution and runs every test project under Mono and Xvfb.
# Needs the stand-ins that the tests use running (see README); prints "N passed, N failed" last.
set -o pipefail
cd "$(dirname "$0")"
dotnet build Backend.slnx -nologo -v q || exit 1
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
export MONO_IOMAP=all
# RenmeBex's browser: Selenium Manager of this machine's architecture finds chromedriver and, for
# Chrome, Debian's chromium launcher, which adds the flags of /etc/chromium.d (see stubs/start.sh).
rid=linux-x64; [ "$(uname -m)" = aarch64 ] && rid=linux-arm64
export SE_MANAGER_PATH="$PWD/003_RenmeBex/src/bin/Debug/net48/runtimes/$rid/native/selenium-manager"
export SE_OFFLINE=true
tests=$(for p in */tests/*.Tests.??proj; do n=$(basename "${p%.*}"); echo "$(dirname "$p")/bin/Debug/net48/$n.dll"; done)
xvfb-run -a -s "-screen 0 1280x1024x24" mono "$runner" $tests -noshadow -parallel none 2>&1 | tee /tmp/backend-tests.log
rc=$?
awk '/Total: +[0-9]+, Errors/ && !/GRAND/ { gsub(/,/, ""); t += $3; e += $5; f += $7; s += $9 }
     END { printf "%d passed, %d failed\n", t - e - f - s, e + f; exit (e + f > 0 || t == 0) }' /tmp/backend-tests.log || rc=1
exit $rc
