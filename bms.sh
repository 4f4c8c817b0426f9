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
    # The SQL Server stand-in keeps the program's database in the user's data folder.
    data="$HOME/.local/share/Background Music System"
    port=${BMS_SQL_PORT:-14330}
    mkdir -p "$data"
    dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll "$port" "$data/bms.sqlite" > "$data/sqlserver.log" 2>&1 &
    server=$!
    trap 'kill $server 2>/dev/null' EXIT
    for _ in $(seq 100); do grep -q listening "$data/sqlserver.log" && break; sleep 0.1; done
    # Point the program's user setting Database_Connection_String at it (Mono's user.config).
    exe=$(realpath src/bin/Debug/BackgroundMusicSystem.exe)
    hash=$(printf 'file://%s' "$exe" | sha1sum | cut -d' ' -f1)
    python3 - "$data/BackgroundMusicSystem.exe_Url_$hash/user.config" \
        "Data Source=127.0.0.1,$port;Initial Catalog=BMS;User ID=sa;Password=bms;" <<'PY'
import os, sys, xml.etree.ElementTree as ET
path, value = sys.argv[1], sys.argv[2]
section = "BackgroundMusicSystem.My.MySettings"
if os.path.exists(path):
    tree = ET.parse(path)
else:
    os.makedirs(os.path.dirname(path), exist_ok=True)
    tree = ET.ElementTree(ET.fromstring(
        '<configuration><configSections><sectionGroup name="userSettings" type="System.Configuration.UserSettingsGroup, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089">'
        f'<section name="{section}" type="System.Configuration.ClientSettingsSection, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089" requirePermission="false" />'
        f'</sectionGroup></configSections><userSettings><{section} /></userSettings></configuration>'))
settings = tree.getroot().find(f"userSettings/{section}")
node = settings.find("setting[@name='Database_Connection_String']")
if node is None:
    node = ET.SubElement(settings, "setting", name="Database_Connection_String", serializeAs="String")
    ET.SubElement(node, "value")
node.find("value").text = value
tree.write(path, encoding="utf-8", xml_declaration=True)
PY
    mono "$exe"
    ;;
*)
    echo "usage: $0 test|start" >&2; exit 2 ;;
esac
