#!/bin/bash
# Builds the program and the stand-in for the Windows calls (stubs/), then starts the program
# under Mono (./run.sh) or runs its tests under Xvfb (./run.sh test).
set -e
cd "$(dirname "$0")"
mkdir -p stubs/bin
for lib in libUSER32.DLL.so libuser32.so libdwmapi.so; do
    [ stubs/bin/$lib -nt stubs/windows.c ] || gcc -shared -fPIC -o stubs/bin/$lib stubs/windows.c
done
# Mono's file calls take the code's "\" paths; its DllImports find the stand-in.
export MONO_IOMAP=all LD_LIBRARY_PATH=$PWD/stubs/bin${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}
if [ "$1" = test ]; then
    dotnet build tests -nologo -v q
    # A fresh HOME gives an empty registry (~/.mono/registry) and notes folder.
    DOTNET_CLI_HOME=$HOME HOME=$(mktemp -d) xvfb-run -a sh -c "openbox & sleep 1; dotnet test tests --no-build -nologo"
else
    dotnet build src/part.vbproj -nologo -v q
    # Each copy runs as a process named after the program (a copy of the runtime, not a link),
    # so a second start finds the first.
    [ -e stubs/bin/ねこまみれふせん ] || cp /usr/bin/mono-sgen stubs/bin/ねこまみれふせん
    exec stubs/bin/ねこまみれふせん src/bin/Debug/net48/ねこまみれふせん.exe
fi
