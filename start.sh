#!/usr/bin/env bash
# Builds the program and starts it from Module.Main under Xvfb (xvfb-run; set DISPLAY to use a real one).
# The start checks the .NET Framework version in the registry, as a Windows install writes it; here it
# is written into Mono's emulated registry, as the host's part.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build 001_MyApp/src/MyApp.csproj -nologo -v q
ndp="/etc/mono/registry/LocalMachine/software/microsoft/net framework setup/ndp"
mkdir -p "$ndp/v4.0" "$ndp/v4/full"
printf '<values>\n<value name="Install" type="int">1</value>\n<value name="Release" type="int">528040</value>\n</values>\n' > "$ndp/v4/full/values.xml"
export MONO_IOMAP=all
if [ -n "${DISPLAY:-}" ]; then exec mono 001_MyApp/src/bin/Debug/MyApp.exe "$@"; fi
exec xvfb-run -a mono 001_MyApp/src/bin/Debug/MyApp.exe "$@"
