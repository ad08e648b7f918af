# Sourced by start.sh: starts the SQL Server stand-in on 127.0.0.1:$SQL_PORT and sets up the ODBC
# DSN PC7810 (unixODBC with FreeTDS) to point at it. Its log of changes is run/sqlserver.log.
STUBS="$ROOT/stubs"
: > "$RUN/sqlserver.log"
nohup mono "$STUBS/SqlServer/bin/Debug/net48/SqlServerStandIn.exe" "$SQL_PORT" "$STUBS/SqlServer/seed.tsv" \
  "$RUN/sqlserver.log" > "$RUN/sqlserver.out" 2>&1 &
echo $! > "$RUN/sqlserver.pid"
cat > "$RUN/odbcinst.ini" <<INI
[FreeTDS]
Driver = $(dpkg -L tdsodbc | grep -m 1 '/libtdsodbc\.so$')
INI
cat > "$RUN/odbc.ini" <<INI
[PC7810]
Driver = FreeTDS
Server = 127.0.0.1
Port = $SQL_PORT
Database = PC7810
TDS_Version = 7.4
INI
export ODBCSYSINI="$RUN" ODBCINI="$RUN/odbc.ini"
for i in $(seq 1 50); do
  (exec 3<>/dev/tcp/127.0.0.1/$SQL_PORT) 2>/dev/null && break
  sleep 0.2
done
