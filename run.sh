#!/usr/bin/env bash
# Installs what the project needs (Mono and Xvfb from apt, Azurite from npm, NuGet packages),
# builds it, and runs Azurite on 127.0.0.1:10000 while it works, stopping it after.
#   bash run.sh test                    builds and runs all tests
#   bash run.sh example SL 01 SI 1001   starts the example host with these arguments
set -euo pipefail
cd "$(dirname "$0")"
if ! command -v xvfb-run >/dev/null || ! [ -d /usr/lib/mono/gac/System.Windows.Forms ]; then
  apt-get update
  DEBIAN_FRONTEND=noninteractive apt-get install -y --no-install-recommends mono-devel libmono-system-windows-forms4.0-cil xvfb xauth
fi
[ -x .azurite/node_modules/.bin/azurite-blob ] || npm install --prefix .azurite --no-audit --no-fund azurite@3.34.0
.azurite/node_modules/.bin/azurite-blob --blobHost 127.0.0.1 --blobPort 10000 --location .azurite/data \
  --skipApiVersionCheck --disableTelemetry > .azurite/log 2>&1 &
trap "kill $! 2>/dev/null" EXIT
for _ in $(seq 100); do (echo > /dev/tcp/127.0.0.1/10000) 2>/dev/null && break; sleep 0.2; done
case "${1:-}" in
  test)
    dotnet build tests/Tests.vbproj -v q -nologo
    xvfb-run -a mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/bin/Debug/net48/Tests.dll ;;
  example)
    shift
    dotnet build example/ExampleHost.vbproj -v q -nologo
    cd example/bin/Debug/net48
    if [ -n "${DISPLAY:-}" ]; then mono ExampleHost.exe "$@"; else xvfb-run -a mono ExampleHost.exe "$@"; fi ;;
  *) echo "usage: bash run.sh test | bash run.sh example ARGS..."; exit 2 ;;
esac
