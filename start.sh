#!/usr/bin/env bash
# Starts a program from out/ (build it first with: bash build.sh build).
#   bash start.sh inspector [DEF=file.nid DATA=file.csv OUTPUT=out.csv INPUTSEL=n OUTPUTSEL=n]
#   bash start.sh main [command-line options]   (starts the stand-ins it needs first)
set -euo pipefail
cd "$(dirname "$0")"
ROOT="$PWD"
export MONO_IOMAP=all
what="${1:-}"; shift || true
run() { if [ -n "${DISPLAY:-}" ]; then mono "$@"; else xvfb-run -a -s "-screen 0 1280x1024x24 -nolisten tcp -noreset" mono "$@"; fi; }
case "$what" in
  inspector) run "$ROOT/out/GarbeNoInspector.exe" "$@" ;;
  main)
    bash "$ROOT/stubs/SqlServer/start.sh" "$ROOT/out/sqlserver"
    run "$ROOT/out/SELTEDOR.exe" "$@" ;;
  *) echo "usage: bash start.sh inspector|main [arguments]" >&2; exit 2 ;;
esac
