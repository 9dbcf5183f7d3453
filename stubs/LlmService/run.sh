#!/usr/bin/env bash
# Stand-in for the LLM chat service (OpenAI / Azure OpenAI / Ollama) used for running and testing this code base: starts/stops it.
#   bash stubs/LlmService/run.sh start   build if needed, start in background, wait for the port, pid -> $LLMSTUB_PID
#   bash stubs/LlmService/run.sh stop    kill the process whose pid is in the pid file
# Settings (environment): LLMSTUB_PORT (14390), LLMSTUB_PID (stubs/LlmService/server.pid), LLMSTUB_LOG (stubs/LlmService/server.log).
# The configuration row Global.ServicoLLM_Url points the code at it: http://127.0.0.1:<port>/ (Azure OpenAI, Ollama).
set -euo pipefail
here="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
port="${LLMSTUB_PORT:-14390}"
pidfile="${LLMSTUB_PID:-$here/server.pid}"
log="${LLMSTUB_LOG:-$here/server.log}"
dll="$here/bin/Release/net10.0/LlmService.dll"

case "${1:-}" in
  start)
    if [ -f "$pidfile" ] && kill -0 "$(cat "$pidfile")" 2>/dev/null; then echo "already running (pid $(cat "$pidfile"))"; exit 0; fi
    if [ ! -f "$dll" ] || [ -n "$(find "$here" -maxdepth 1 \( -name '*.cs' -o -name '*.csproj' \) -newer "$dll")" ]; then
      dotnet build "$here/LlmService.csproj" -c Release -nologo -v q >&2
    fi
    nohup dotnet "$dll" --port "$port" >"$log" 2>&1 &
    echo $! >"$pidfile"
    for _ in $(seq 1 200); do
      if grep -q listening "$log" 2>/dev/null && (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; then echo "LLM service stand-in listening on 127.0.0.1:$port (pid $(cat "$pidfile"))"; exit 0; fi
      if ! kill -0 "$(cat "$pidfile")" 2>/dev/null; then cat "$log" >&2; echo "LLM service stand-in failed to start" >&2; exit 1; fi
      sleep 0.1
    done
    echo "LLM service stand-in did not open port $port" >&2; exit 1
    ;;
  stop)
    if [ -f "$pidfile" ]; then kill "$(cat "$pidfile")" 2>/dev/null || true; rm -f "$pidfile"; fi
    ;;
  *) echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
