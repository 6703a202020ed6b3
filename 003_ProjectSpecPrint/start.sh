#!/usr/bin/env bash
# Starts ProjectSpecPrint under Mono, playing its host program: the host writes PSwin4.ini in the
# common application-data folder (Mono: /usr/share/LanleVel) with the SIF to print, the template
# folder and the function, then starts SpecPrint. Usage: start.sh 1|2|3
#   1 the template picker, 2 the print preview of the most recent report, 3 (or other) the designer.
set -u
cd "$(dirname "$0")"
func="${1:-3}"
dotnet build -c Release -nologo -v q src/ProjectSpecPrint.csproj >/dev/null || exit 1
ini_dir=/usr/share/LanleVel
mkdir -p "$ini_dir" || exit 1
printf '[Printer]\r\nTempPrintDocument=%s\r\nXML Template Directory=%s\r\nFunction=%s\r\n' \
  "$PWD/example/Example.sif" "$PWD/templates" "$func" > "$ini_dir/PSwin4.ini"
run=(mono src/bin/Release/net48/ProjectSpecPrint.exe)
[ -n "${DISPLAY:-}" ] || run=(xvfb-run -a "${run[@]}")
MONO_IOMAP=all exec "${run[@]}"
