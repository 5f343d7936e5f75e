#!/bin/bash
# Builds the stand-ins, the program and the tests, then runs the test suite under Mono with Xvfb
# (the native stand-in preloaded, so COM2 can be a pty): one process a test class, so that each
# class starts the program as a new process does; the database the first one makes is shared.
set -e
cd "$(dirname "$0")"
dotnet build tests/Tests.vbproj -nologo -v q
export MONO_IOMAP=all LANG=C.UTF-8 MONO_REGISTRY_PATH=$(mktemp -d) TESTS_DATABASE=$(mktemp -d)/
xvfb-run -a -s "-screen 0 800x600x24 -noreset" bash -c '
status=0
log=$(mktemp)
for class in $(ls tests/*Tests.vb | xargs -n1 basename | sed "s/\.vb$//"); do
    # Filters given (e.g. -method "mPhoton_S.Tests.MenuTests.*"): only the classes they name, by them alone.
    filter="-class mPhoton_S.Tests.$class"
    if [ $# -gt 0 ]; then [[ "$*" == *"Tests.$class."* ]] || continue; filter=; fi
    # A class whose process ends without its summary (Mono aborts now and then: where the program
    # aborts a thread of its own, or where its X11 driver finds the invalid areas of a window changed
    # by another thread; or its runtime hangs at exit after the tests, killed after 10 minutes) runs
    # once more; twice fails.
    for attempt in 1 2; do
        timeout -s KILL 600 env LD_PRELOAD="$PWD/tests/bin/Debug/net48/libcepanel.so" mono "$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/bin/Debug/net48/Tests.dll -noshadow $filter "$@" > "$log" 2>&1
        rc=$?
        cat "$log"
        grep -q "TEST EXECUTION SUMMARY" "$log" && break
        echo "run-tests: $class ended without its summary (attempt $attempt)"
    done
    [ $rc -eq 0 ] || status=1
done
exit $status' run-tests "$@"
