# Sourced by start.sh and test.sh: installs what is missing, builds the project it is given, and sets the
# environment the add-in runs in, as Windows and Outlook would.
set -euo pipefail
cd "$(dirname "${BASH_SOURCE[0]}")"
missing=""
for package in mono-devel libmono-system-windows-forms4.0-cil xvfb xauth; do
    dpkg -s "$package" >/dev/null 2>&1 || missing="$missing $package"
done
if [ -n "$missing" ]; then
    apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $missing >/dev/null
fi
dotnet build "$1" -nologo -v q -clp:NoSummary
export USERPROFILE="${USERPROFILE:-$HOME}" MONO_IOMAP=all
display=""
[ -n "${DISPLAY:-}" ] || display="xvfb-run -a -s -noreset"
