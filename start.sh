#!/usr/bin/env bash
# Starts the schema service stand-in on 127.0.0.1:8731 (the address in src/app.config), then the
# workbook in the Excel stand-in; the service stops when the host's window closes.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build src/BelviRex.vbproj -nologo -v q
dotnet build stubs/SchemaService/SchemaService.vbproj -nologo -v q
export MONO_IOMAP=all UserProfile="${UserProfile:-$HOME}"
mono stubs/SchemaService/bin/Debug/net48/SchemaService.exe 8731 &
service=$!
trap 'kill $service' EXIT
until (exec 3<>/dev/tcp/127.0.0.1/8731) 2>/dev/null; do sleep 0.2; done
mono src/bin/Debug/net48/ExcelStandIn.exe
