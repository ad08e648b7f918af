#!/bin/bash
# Runs the test project against the started site and stand-ins: all tests with enterprise mode 0,
# then those of the TenDigitSite category with the site restarted in enterprise mode 2.
# The last line is "N passed, N failed"; the exit code is non-zero when a test failed.
ROOT="$(cd "$(dirname "$0")" && pwd)"
RESULTS="$ROOT/run/test-results"
rm -rf "$RESULTS"
mkdir -p "$RESULTS" "$ROOT/run/test-registry"
export MONO_REGISTRY_PATH="$ROOT/run/test-registry" MONO_IOMAP=all
export ODBCSYSINI="$ROOT/run" ODBCINI="$ROOT/run/odbc.ini"

LORVALIN_ENTERPRISE_MODE=0 "$ROOT/start.sh" || exit 1
dotnet test "$ROOT/tests/LorvaLin.Tests.vbproj" --filter "Category!=TenDigitSite" \
  --logger "trx;LogFileName=standard.trx" --results-directory "$RESULTS"
LORVALIN_ENTERPRISE_MODE=2 "$ROOT/start.sh" || exit 1
dotnet test "$ROOT/tests/LorvaLin.Tests.vbproj" --no-build --filter "Category=TenDigitSite" \
  --logger "trx;LogFileName=tendigit.trx" --results-directory "$RESULTS"
"$ROOT/stop.sh"

python3 - "$RESULTS" <<'PY'
import glob, re, sys
passed = failed = 0
for f in glob.glob(sys.argv[1] + "/*.trx"):
    m = re.search(r'<Counters [^>]*?passed="(\d+)" failed="(\d+)"', open(f, encoding="utf-8-sig").read())
    if m:
        passed += int(m.group(1)); failed += int(m.group(2))
print(f"{passed} passed, {failed} failed")
sys.exit(1 if failed or not passed else 0)
PY
