#!/usr/bin/env bash
# Starts TechTools under Mono. Plays the Windows host first: Mono's registry lacks the UAC policy
# value that TechTools reads at start, so it is seeded with Windows' default (EnableLUA=1) when missing.
# The Windows programs it starts are played by stubs/bin, put on PATH.
set -u
cd "$(dirname "$0")"
dotnet build -c Release -nologo -v q src/TechTools.vbproj >/dev/null || exit 1
key="${MONO_REGISTRY_PATH:-/etc/mono/registry}/LocalMachine/software/microsoft/windows/currentversion/policies/system"
if ! grep -q EnableLUA "$key/values.xml" 2>/dev/null; then
  mkdir -p "$key" && printf '<values>\n<value name="EnableLUA" type="int">1</value>\n</values>\n' > "$key/values.xml"
fi
run=(mono src/bin/Release/net48/TechTools.exe)
[ -n "${DISPLAY:-}" ] || run=(xvfb-run -a "${run[@]}")
PATH="$PWD/../stubs/bin:$PATH" MONO_IOMAP=all exec "${run[@]}"
