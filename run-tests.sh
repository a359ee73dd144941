#!/usr/bin/env bash
# Builds every project of CancelaNET.sln, starts the stand-ins the tests need (stubs/), runs every
# test assembly under Mono and Xvfb with the xUnit console runner, then stops the stand-ins.
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build CancelaNET.sln -nologo -clp:ErrorsOnly || exit 1

packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: *//')
runner="$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
work=$(mktemp -d)
pids=()
stop() { [ ${#pids[@]} -gt 0 ] && kill "${pids[@]}" 2>/dev/null; wait 2>/dev/null; rm -rf "$work"; }
trap stop EXIT
free_port() { python3 -c 'import socket; s=socket.socket(); s.bind(("127.0.0.1", 0)); print(s.getsockname()[1])'; }
wait_port() { for _ in $(seq 1 150); do (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null && return 0; sleep 0.2; done; echo "port $1 did not open" >&2; return 1; }

# Loopback SMTP sink (Debian's python3-aiosmtpd): every message lands as a file in $CANCELANET_SMTP_DIR/new.
export CANCELANET_SMTP_PORT=$(free_port) CANCELANET_SMTP_DIR="$work/mail"
mkdir -p "$CANCELANET_SMTP_DIR"/{tmp,new,cur}
/usr/bin/aiosmtpd -n -l "127.0.0.1:$CANCELANET_SMTP_PORT" -c aiosmtpd.handlers.Mailbox "$CANCELANET_SMTP_DIR" & pids+=($!)
wait_port "$CANCELANET_SMTP_PORT" || exit 1

# SQL Server stand-in (stubs/SqlServer) with fresh eBook, Estuder and Password catalogs from sql/.
export CANCELANET_SQL_PORT=$(free_port) CANCELANET_SQL_USER=sa CANCELANET_SQL_PASSWORD="Pw-$RANDOM$RANDOM"
dotnet stubs/SqlServer/bin/Debug/SqlServer.dll --port "$CANCELANET_SQL_PORT" --data "$work/db" \
  --user "$CANCELANET_SQL_USER" --password "$CANCELANET_SQL_PASSWORD" \
  --init eBook=sql/eBook.sql --init Estuder=sql/Estuder.sql --init Password=sql/Password.sql \
  > "$work/sqlserver.log" 2>&1 & pids+=($!)
wait_port "$CANCELANET_SQL_PORT" || { cat "$work/sqlserver.log"; exit 1; }

status=0; passed=0; failed=0
for project in $(dotnet sln CancelaNET.sln list | grep '^tests/' | tr '\\' '/'); do
  dll="$(dirname "$project")/bin/Debug/$(basename "$project" .vbproj).dll"
  xvfb-run -a mono "$runner" "$dll" -noshadow -nologo -xml "$work/result.xml" || status=1
  [ -f "$work/result.xml" ] || { status=1; continue; }
  p=$(grep -o '<assembly [^>]*' "$work/result.xml" | grep -o ' passed="[0-9]*"' | grep -o '[0-9]*')
  f=$(grep -o '<assembly [^>]*' "$work/result.xml" | grep -o ' failed="[0-9]*"' | grep -o '[0-9]*')
  passed=$((passed + ${p:-0})); failed=$((failed + ${f:-0})); rm -f "$work/result.xml"
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] || status=1
exit $status
