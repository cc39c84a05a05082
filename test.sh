#!/usr/bin/env bash
# Builds all three programs and runs every test, with the stand-ins for the time server
# (UDP 127.0.0.1:123) and the AEAT service (http://127.0.0.1:18080/) started for the run.
set -euo pipefail
cd "$(dirname "$0")"
python3 stubs/ntp_standin.py & ntp=$!
python3 stubs/aeat_standin.py 18080 & aeat=$!
trap 'kill $ntp $aeat 2>/dev/null || true' EXIT
export VERIFACTU_SOAP_URL=http://127.0.0.1:18080/
dotnet build Verifactu.slnx
xvfb-run -a dotnet test Verifactu.slnx --no-build
