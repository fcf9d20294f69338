#!/usr/bin/env bash
# Joins NAS to the stand-ins of stubs/ and runs it: `start` opens the program, `test` runs the tests.
# Builds libmpr.so and the LoginServer, starts the server on a free loopback port (its output goes to
# $LOGIN_SERVER_LOG), runs the program with http_proxy, LD_LIBRARY_PATH and NAS_ROOT set for it alone,
# under Xvfb when DISPLAY is unset, and stops the server when the program ends.
set -e
stubs=$(cd "$(dirname "$0")" && pwd)
top=$(dirname "$stubs")
gcc -shared -fPIC -o "$stubs/libmpr.so" "$stubs/mpr.c"
dotnet build -nologo -v q -clp:ErrorsOnly "$stubs/LoginServer"
case "$1" in
  start) dotnet build -nologo -v q -clp:ErrorsOnly "$top/src"
         cmd=(mono "$top/src/bin/Debug/net48/NAS.exe") ;;
  test)  dotnet build -nologo -v q -clp:ErrorsOnly "$top/tests"
         packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
         cmd=(mono "$packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" "$top/tests/bin/Debug/net48/Tests.dll")
         cd "$(mktemp -d)" ;;
  *) echo "usage: $0 start|test" >&2; exit 2 ;;
esac
port=$((20000 + RANDOM % 20000))
while (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; do port=$((port + 1)); done
export LOGIN_SERVER_LOG=${LOGIN_SERVER_LOG:-$(mktemp)}
mono "$stubs/LoginServer/bin/Debug/net48/LoginServer.exe" "$port" "$stubs/users.txt" >"$LOGIN_SERVER_LOG" 2>&1 &
server=$!
trap 'kill $server 2>/dev/null' EXIT
until (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; do kill -0 $server; sleep 0.2; done
[ -n "$DISPLAY" ] || cmd=(xvfb-run -a "${cmd[@]}")
http_proxy=http://127.0.0.1:$port LD_LIBRARY_PATH=$stubs${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH} \
  NAS_ROOT=${NAS_ROOT:-$stubs/nas} "${cmd[@]}"
