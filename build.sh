#!/usr/bin/env bash
# Builds every project of the tree and runs the tests under Mono; closes with "N passed, N failed".
# GATED lists the projects whose compile errors fail the run (.ci/run sets it); a project not on
# the list is built and its error count printed. Unset, every project is gated.
set -u
cd "$(dirname "$0")"
PROJECTS="CBIOS4NET/CBIOS4NET.csproj correlationControl/correlationControl.csproj
 MitaRen/MitaRen.csproj $(ls stubs/*/*.csproj) HelixPile/src/HelixPile.vbproj"
TESTS=$(ls tests/*/*.??proj 2>/dev/null)
GATED=${GATED:-$PROJECTS $TESTS}
export MONO_IOMAP=all
fail=0
for p in $PROJECTS $TESTS; do
  log=$(mktemp)
  dotnet build "$p" -c Release -v q -nologo > "$log" 2>&1
  n=$(grep -E ': error [A-Z]+[0-9]+' "$log" | sed -E 's/ \[[^]]*\]$//' | sort -u | wc -l)
  if [[ " $(echo $GATED) " == *" $p "* ]]; then
    if [ "$n" -ne 0 ] || ! grep -q "Build succeeded" "$log"; then
      grep -E 'error' "$log" | sort -u | head -50; echo "FAILED: $p ($n errors)"; fail=1
    else echo "built: $p"; fi
  else
    echo "not yet gated: $p: $n errors"
  fi
  rm -f "$log"
done
[ $fail -eq 0 ] || { echo "0 passed, 1 failed"; exit 1; }
RUNNER=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
passed=0; failed=0
for t in $TESTS; do
  name=$(basename "${t%.*}")
  dll="$(dirname "$t")/bin/Release/net48/$name.dll"
  [ -f "$dll" ] || continue
  xml=$(mktemp)
  timeout 600 xvfb-run -a mono "$RUNNER" "$dll" -noshadow -xml "$xml" | grep -vE '^\s*$'
  read p f < <(python3 -c "import sys,xml.etree.ElementTree as E;a=E.parse(sys.argv[1]).getroot().findall('assembly');print(sum(int(x.get('passed',0)) for x in a),sum(int(x.get('failed',0))+int(x.get('errors',0)) for x in a))" "$xml" 2>/dev/null || echo "0 1")
  passed=$((passed+p)); failed=$((failed+f)); rm -f "$xml"
done
echo "$passed passed, $failed failed"
[ $failed -eq 0 ]
