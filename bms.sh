#!/usr/bin/env bash
# Builds, tests and starts the Background Music System under Mono.
#   ./bms.sh test    build everything and run the tests
#   ./bms.sh start   start the stand-in servers on 127.0.0.1 and the program
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1

build() {
    dotnet build BackgroundMusicSystem.sln -nologo -v q -clp:ErrorsOnly
}

case "${1:-}" in
test)
    build
    runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
    set +e
    xvfb-run -a mono "$runner" tests/BackgroundMusicSystem.Tests/bin/Debug/BackgroundMusicSystem.Tests.dll -noshadow -parallel none | tee testresults.txt
    rc=${PIPESTATUS[0]}
    set -e
    summary=$(grep -E "Total: [0-9]+" testresults.txt | tail -1)
    total=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$summary")
    failed=$(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$summary")
    errors=$(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$summary")
    skipped=$(sed -E 's/.*Skipped: ([0-9]+).*/\1/' <<<"$summary")
    echo "$((total - failed - skipped)) passed, $((failed + errors)) failed"
    exit $rc
    ;;
start)
    build
    exec mono src/bin/Debug/BackgroundMusicSystem.exe
    ;;
*)
    echo "usage: $0 test|start" >&2; exit 2 ;;
esac
