#!/usr/bin/env bash
# Brings up the stand-ins once (the SQL Server stand-in, the Kerberos realm of kerberos.sh) and
# runs PelvaVel.exe under Mono with the given arguments and the environment they need: KRB5_*,
# MONO_IOMAP=all, and the sqlcmd.exe stand-in on PATH. Sourced, it only brings up the stand-ins
# and exports that environment. Build first (README).
stubs=$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)
source "$stubs/kerberos.sh"
export MONO_IOMAP=all PATH="$stubs/sqlcmd/bin/Debug/net48:$PATH"
chmod +x "$stubs/sqlcmd/bin/Debug/net48/sqlcmd.exe"
if ! pgrep -f "mono .*SqlServer.exe" > /dev/null; then
  mono "$stubs/SqlServer/bin/Debug/net48/SqlServer.exe" > "${TMPDIR:-/tmp}/pelvavel-sqlserver.log" 2>&1 &
  for _ in $(seq 50); do mono "$stubs/sqlcmd/bin/Debug/net48/sqlcmd.exe" -L | grep -q '\\' && break; sleep 0.2; done
fi
if [ "${BASH_SOURCE[0]}" = "$0" ]; then
  exec mono "$stubs/../src/bin/Debug/net48/PelvaVel.exe" "$@"
fi
