# Builds everything and runs the tests under Mono with the xunit console runner.
source "$(dirname "$0")/setup.sh" tests/Delegator.Tests.vbproj
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
log="$(mktemp)"
status=0
$display mono "$runner" tests/bin/Debug/net48/Delegator.Tests.dll -noshadow | tee "$log" || status=$?
awk -F'[:,] *' '/Total:/ { print "tests: " $2 - $4 - $6 - $8 " passed, " $4 + $6 " failed" }' "$log"
rm -f "$log"
exit $status
