#!/usr/bin/env bash
# Builds and tests the project, and installs and starts its programs where the phone keeps them
# (see README.md). The programs run under Mono with MONO_IOMAP=all, on the X display in DISPLAY.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
case "${1:-}" in
  test)
    for project in tests/*/*.??proj; do
      dotnet test "$project" --blame-hang-timeout 5m
    done ;;
  app)
    dotnet build 001_CyvoRio/src/App.vbproj
    mkdir -p "/Program Files/App"
    cp -r 001_CyvoRio/src/bin/Debug/net48/. "/Program Files/App/"
    cd "/Program Files/App" && exec mono App.exe ;;
  *)
    echo "usage: $0 test|app" >&2; exit 2 ;;
esac
