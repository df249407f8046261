#!/bin/bash
# Builds everything: the native stand-ins (stubs/BulletWrapper, stubs/user32), the Managed DirectX
# stand-ins, the program and its tests. "bash build.sh test" then runs the tests under Mono, in a
# virtual X display when there is none.
set -e
cd "$(dirname "$0")"
for lib in BulletWrapper user32; do
    cmake -S stubs/$lib -B stubs/$lib/build -DCMAKE_BUILD_TYPE=Release > /dev/null
    cmake --build stubs/$lib/build
done
dotnet build tests/BraviMex.Tests.vbproj -c Release
if [ "$1" = "test" ]; then
    cd tests/bin/Release
    run="mono nunit3-console.exe BraviMex.Tests.dll --inprocess --noheader"
    export MONO_IOMAP=all
    set +e
    if [ -z "$DISPLAY" ]; then xvfb-run -a -s "-screen 0 1024x768x24" $run; else $run; fi
    rc=$?
    count() { grep -o -m1 "$1=\"[0-9]*\"" TestResult.xml | grep -o "[0-9]*"; }
    echo "$(count passed) passed, $(count failed) failed"
    exit $rc
fi
