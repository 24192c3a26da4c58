#!/usr/bin/env bash
# Builds and tests the project, and installs and starts its programs where the phone keeps them
# (see README.md). The programs run under Mono with MONO_IOMAP=all, on the X display in DISPLAY.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all

# Copies a build into the phone's folder; a cyvorio.xml there already keeps its schedules.
install() {
  mkdir -p "$2"
  for f in "$1"/*; do
    [ "${f##*/}" = cyvorio.xml ] && [ -e "$2/cyvorio.xml" ] || cp -r "$f" "$2/"
  done
}

# The C# program with its library and the console, in \Program Files\CyvoRio\.
install_cyvorio() {
  dotnet build CyvoRio.Console/src/CyvoRio.Console.csproj
  dotnet build CyvoRio/CyvoRio.csproj
  install CyvoRio.Console/src/bin/Debug/net48 "/Program Files/CyvoRio"
  install CyvoRio/bin/Debug/net48 "/Program Files/CyvoRio"
  mkdir -p "/Windows/Start Menu/Programs"
}

case "${1:-}" in
  test)
    for project in tests/*/*.??proj; do
      dotnet test "$project" --blame-hang-timeout 5m
    done ;;
  app)
    dotnet build CyvoRio/src/App.vbproj
    install CyvoRio/src/bin/Debug/net48 "/Program Files/App"
    cd "/Program Files/App" && exec mono App.exe ;;
  cyvorio)
    install_cyvorio
    cd "/Program Files/CyvoRio" && exec mono CyvoRio.exe ;;
  console)
    shift
    install_cyvorio >/dev/null
    cd "/Program Files/CyvoRio" && exec mono CyvoRio.Console.exe "$@" ;;
  *)
    echo "usage: $0 test|app|cyvorio|console ARGUMENTS..." >&2; exit 2 ;;
esac
