# Starts the stand-in Outlook host with the add-in loaded: bash start.sh PROFILE... (see README.md).
profiles=()
for file in "$@"; do profiles+=("$(realpath "$file")"); done
source "$(dirname "$0")/setup.sh" src/Delegator.vbproj
export DELEGATOR_LICENSE_URI="${DELEGATOR_LICENSE_URI:-http://127.0.0.1:18080/license}"
cd src/bin/Debug/net48
$display mono OutlookStandIn.exe Delegator.dll "${profiles[@]}"
