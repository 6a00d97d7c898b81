#!/usr/bin/env bash
# Builds every part and runs all tests under Mono, with a display and the stand-in servers they need.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build SydaRa.slnx -v q -nologo
BIN=tests/bin/Debug
# The runner sits beside the tests, so the program's settings and data/ folder land under tests/bin.
cp "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/* "$BIN"/
# The tests run in the runner's own domain, which reads their settings from its config file.
cp "$BIN"/Tests.dll.config "$BIN"/xunit.console.exe.config
export MONO_IOMAP=all
if [ -z "${DISPLAY:-}" ]; then
  Xvfb :97 -screen 0 1280x1024x24 -dpi 96 >/dev/null 2>&1 &
  export DISPLAY=:97
  sleep 1
fi
# The site, the vendor service and SMTP stand-ins; the mail tests read what the SMTP one prints.
SMTP_LOG="$PWD/$BIN/smtp.log" stubs/serve.sh start
trap 'stubs/serve.sh stop; kill $(jobs -p) 2>/dev/null' EXIT
set +e
mono "$BIN"/xunit.console.exe "$BIN"/Tests.dll -parallel none -noshadow -appdomains denied "$@" | tee /tmp/sydara-tests.log
rc=${PIPESTATUS[0]}
# The plain closing line: N passed, N failed.
grep -o 'Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*' /tmp/sydara-tests.log |
  awk -F'[:,] *' '{ print "tests: " $2-$4-$6 " passed, " $4+$6 " failed" }'
exit $rc
