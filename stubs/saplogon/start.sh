#!/usr/bin/env bash
# Starts the logon-program stand-in so that FenmeRex finds it by the process name "saplogon":
# Mono names a process after its executable file, so it runs from a copy of the mono runtime
# binary named saplogon. Arguments: TOKEN REDIRECTURL SERVICEURL, or one whole LINE.
set -eu
here="$(cd "$(dirname "$0")" && pwd)"
exe="$here/bin/Release/net48/saplogon.exe"
[ -f "$exe" ] || dotnet build -c Release "$here" >/dev/null
runtime="$here/bin/runtime"
mkdir -p "$runtime"
[ -x "$runtime/saplogon" ] || cp "$(readlink -f "$(command -v mono)")" "$runtime/saplogon"
exec "$runtime/saplogon" "$exe" "$@"
