#!/usr/bin/env bash
# Builds every project of the solution and runs every test: the net48 test assemblies run under Mono, with a virtual
# display, and with the SQL Server and LLM stand-ins (stubs/SqlServer, stubs/LlmService) listening on 127.0.0.1 while they run.
set -euo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build Lanletia.sln -nologo -v q
bash stubs/SqlServer/run.sh start
bash stubs/LlmService/run.sh start
trap 'bash stubs/SqlServer/run.sh stop; bash stubs/LlmService/run.sh stop' EXIT
log="$(mktemp)"
set +e
xvfb-run -a dotnet test Lanletia.sln --no-build -nologo -m:1 | tee "$log"
rc=${PIPESTATUS[0]}
set -e
awk '/^(Passed|Failed)!/ { for (i = 1; i < NF; i++) { if ($i == "Passed:") p += $(i + 1); if ($i == "Failed:") f += $(i + 1) } }
     END { printf "tests: %d passed, %d failed\n", p, f }' "$log"
rm -f "$log"
exit "$rc"
