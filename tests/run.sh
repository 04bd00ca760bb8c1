#!/usr/bin/env bash
# Builds the solution, starts the database behind the SQL Server stand-in, and runs every test.
set -uo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build MIRELIA.sln -c Debug -nologo -v q 2>&1 | grep -E ' error |Error\(s\)|Warn.*\(s\)' | sort -u
[ "${PIPESTATUS[0]}" -eq 0 ] || { echo "0 passed, 1 failed"; exit 1; }
bash stubs/SqlServer/start.sh || { echo "0 passed, 1 failed"; exit 1; }
bash hosts/start.sh || { echo "0 passed, 1 failed"; exit 1; }
bash stubs/Outlook/start.sh >/dev/null || { echo "0 passed, 1 failed"; exit 1; }
bash 001_MIRELIACommonDAL/Database/load.sh || { echo "0 passed, 1 failed"; exit 1; }
# The database and application namespace load.sh took (MIRELIA_DATABASE, MIRELIA_APPNAMESPACE) go into the tests' settings.
config=tests/MIRELIA.Tests/bin/Debug/net48/MIRELIA.Tests.dll.config
sed -i -e "s/key=\"Database\" value=\"[^\"]*\"/key=\"Database\" value=\"${MIRELIA_DATABASE:-MIRELIA}\"/" \
       -e "s/key=\"AppNamespace\" value=\"[^\"]*\"/key=\"AppNamespace\" value=\"${MIRELIA_APPNAMESPACE:-MIRELIA}\"/" "$config"
runner=$(ls -d "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
out=$(mktemp)
xvfb-run -a mono "$runner" tests/MIRELIA.Tests/bin/Debug/net48/MIRELIA.Tests.dll -noshadow -parallel none 2>&1 | tee "$out"
line=$(grep -E 'Total: [0-9]+' "$out" | tail -1)
total=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$line"); failed=$(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$line")
errors=$(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$line"); skipped=$(sed -E 's/.*Skipped: ([0-9]+).*/\1/' <<<"$line")
[ -n "$line" ] || { total=0; failed=1; errors=0; skipped=0; }
failed=$((failed + errors))
echo "$((total - failed - skipped)) passed, $failed failed"
[ "$failed" -eq 0 ] && [ "$total" -gt 0 ]
