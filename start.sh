#!/bin/bash
# Starts one program the way a user would: ./start.sh 001_AccessToSDF [arguments]
# Builds first if needed, puts stubs/ on PATH and runs the program with Mono from the output folder
# bin/ (under xvfb-run when no DISPLAY is set). MONO_IOMAP=all lets the programs' absolute paths
# joined with backslashes work; MyDB joins none. AccessToSDF runs without it (also when MyDB starts it),
# since its one path, the settings file
# c:\windows\AccessToSDF.cfg, is relative here, and Mono maps such a path when it writes the file
# but not when File.Exists looks for it.
cd "$(dirname "$0")" || exit 1
case "$1" in
  001*) exe=AccessToSDF.exe iomap= ;;
  002*) exe=IconTray.exe iomap=all; export windir="$PWD/stubs" ;;
  003*) exe=MyDB.exe iomap= ;;
  004*) exe=turbobrowser.exe iomap=all ;;
  *) echo "usage: $0 001_AccessToSDF|002_IconTray|003_MyDB|004_TurboBrowser [arguments]" >&2; exit 2 ;;
esac
shift
[ -f "bin/$exe" ] || dotnet build -v q || exit 1
export PATH="$PWD/stubs:$PATH"
# Mono's file dialogs open in the Desktop folder and refuse to work without one.
mkdir -p "$HOME/Desktop"
if [ -n "$iomap" ]; then export MONO_IOMAP=$iomap; else unset MONO_IOMAP; fi
cd bin || exit 1
if [ -z "$DISPLAY" ]; then
  exec xvfb-run -a mono "$exe" "$@"
fi
exec mono "$exe" "$@"
