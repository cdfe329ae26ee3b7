#!/usr/bin/env bash
# Builds the plug-in, its stand-ins, the example host and the tests, then runs the tests under
# Mono (windows under Xvfb). Installs Mono and Xvfb with apt-get when they are missing.
set -euo pipefail
cd "$(dirname "$0")"
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null || ! command -v xauth >/dev/null ||
   [ ! -e /usr/lib/mono/4.5/System.Windows.Forms.dll ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-runtime mono-devel \
    libmono-system-windows-forms4.0-cil xvfb xauth >/dev/null
fi
dotnet build tests/Tests.vbproj -nologo -v q
export MONO_IOMAP=all
out=$(mktemp)
status=0
timeout 1500 xvfb-run -a mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe \
  tests/bin/Debug/net48/Tests.dll -noshadow | tee "$out" || status=$?
sed -nE 's/.*Total: ([0-9]+), Errors: ([0-9]+), Failed: ([0-9]+), Skipped: ([0-9]+).*/\1 \2 \3 \4/p' "$out" |
  while read -r total errors failed skipped; do
    echo "$((total - errors - failed - skipped)) passed, $((errors + failed)) failed"
  done
rm -f "$out"
exit $status
