#!/usr/bin/env bash
# Builds the add-in, its stand-ins and its tests, starts the conference service stand-in, then
#   ./run.sh test    runs all tests (under Xvfb, with HOME set to a fresh folder)
#   ./run.sh start   opens the stand-in Outlook with the add-in (on $DISPLAY, else under Xvfb)
set -euo pipefail
cd "$(dirname "$0")"
top=$PWD

mkdir -p stubs/bin
gcc -shared -fPIC -o stubs/bin/libDSLVVb.so stubs/DSLVVb.c
gcc -shared -fPIC -o stubs/bin/libshell32.so stubs/shell32.c
dotnet build -nologo -v q stubs/ConferenceService/ConferenceService.vbproj
dotnet build -nologo -v q tests/LorriTro.Tests.vbproj

port=${CONFERENCE_PORT:-8089}
mono stubs/ConferenceService/bin/Debug/net48/ConferenceService.exe "$port" stubs/accounts.xml &
service=$!
trap 'kill $service 2>/dev/null' EXIT
for _ in $(seq 50); do (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null && break; sleep 0.2; done

export MONO_IOMAP=all LD_LIBRARY_PATH="$top/stubs/bin" PATH="$top/stubs:$PATH" http_proxy="http://127.0.0.1:$port"
bin=tests/bin/Debug/net48
case "${1:-}" in
test)
    runner=$(ls "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
    HOME=$(mktemp -d) xvfb-run -a mono "$runner" "$bin/LorriTro.Tests.dll" -noshadow -parallel none ;;
start)
    if [ -n "${DISPLAY:-}" ]; then mono "$bin/Outlook.exe" "$bin/LorriTro.dll"; else xvfb-run -a mono "$bin/Outlook.exe" "$bin/LorriTro.dll"; fi ;;
*)
    echo "usage: $0 test|start" >&2; exit 2 ;;
esac
