#!/usr/bin/env bash
# Installs what is missing (Debian packages, NuGet restore), builds everything that compiles and
# runs all tests under Mono. Prints one closing line "N passed, N failed"; exits non-zero when a
# build or a test fails.
set -u
cd "$(dirname "$0")"
export DEBIAN_FRONTEND=noninteractive
need=""
for p in mono-runtime libmono-system-windows-forms4.0-cil mono-devel xvfb xauth libxtst6 cups printer-driver-cups-pdf; do
  dpkg -s "$p" >/dev/null 2>&1 || need="$need $p"
done
if [ -n "$need" ]; then
  apt-get update -q >/dev/null && apt-get install -y -q $need >/dev/null || { echo "apt-get install failed"; exit 1; }
fi
# A CUPS queue printing to PDF (into the job owner's ~/PDF) stands in for a printer.
pgrep -x cupsd >/dev/null || cupsd
lpstat -p PDF >/dev/null 2>&1 || { lpadmin -p PDF -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd -E && lpadmin -d PDF; } >/dev/null 2>&1

tests=(004_TechTools/tests/TechTools.Tests.vbproj 003_ProjectSpecPrint/tests/ProjectSpecPrint.Tests.csproj)
for proj in stubs/C1/C1.csproj "${tests[@]}"; do
  dotnet build -c Release -nologo -v q "$proj" || { echo "build failed: $proj"; exit 1; }
done

# Tests get their own home (HKCU registry, settings) and machine registry, as a fresh Windows host would,
# and stubs/bin on PATH for the Windows programs the tools start.
scratch=$(mktemp -d)
mkdir -p "$scratch/Desktop"  # Mono's file dialogs start there, and refuse a home without one
# The runner runs from a copy whose config keeps the process alive when a thread of Mono's own
# file dialog fails (it lists folders on a worker that may outlive the dialog's window).
cp -r ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48 "$scratch/runner"
sed -i 's#<runtime>#<runtime><legacyUnhandledExceptionPolicy enabled="1" />#' "$scratch/runner/xunit.console.exe.config"
runner="$scratch/runner/xunit.console.exe"
passed=0; failed=0; status=0
for proj in "${tests[@]}"; do
  dll="$(dirname "$proj")/bin/Release/net48/$(basename "${proj%.*}").dll"
  out=$(HOME="$scratch" PATH="$PWD/stubs/bin:$PATH" MONO_REGISTRY_PATH="$scratch/machine" MONO_IOMAP=all \
        timeout 1200 xvfb-run -a mono "$runner" "$dll" -noshadow 2>&1)
  rc=$?
  echo "$out"
  line=$(echo "$out" | grep -E "Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+" | tail -1)
  if [ -z "$line" ]; then failed=$((failed + 1)); status=1; continue; fi
  total=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/')
  errors=$(echo "$line" | sed -E 's/.*Errors: ([0-9]+).*/\1/')
  fail=$(echo "$line" | sed -E 's/.*Failed: ([0-9]+).*/\1/')
  skip=$(echo "$line" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
  passed=$((passed + total - fail - skip)); failed=$((failed + fail + errors))
  [ "$rc" -eq 0 ] && [ "$fail" -eq 0 ] && [ "$errors" -eq 0 ] || status=1
done
rm -rf "$scratch"
echo "$passed passed, $failed failed"
exit $status
