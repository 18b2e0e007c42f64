# Stand-in for SQL Server, for running TelnoVel where SQL Server cannot be had.
# Stops what start.sh started: the SQL Server stand-in and the private Kerberos KDC (by their pid
# files in ${TELNOVEL_RUN:-/tmp/telnovel}). Run it or source it; the databases are kept.
_telnovel_stop() {
    local run pidfile pid i
    run=${TELNOVEL_RUN:-/tmp/telnovel}
    for pidfile in "$run/sqlserver.pid" "$run/krb5kdc.pid"; do
        [ -f "$pidfile" ] || continue
        pid=$(cat "$pidfile" 2>/dev/null) || pid=
        if [ -n "$pid" ] && kill -0 "$pid" 2>/dev/null; then
            kill "$pid" 2>/dev/null || true
            for i in $(seq 1 50); do
                kill -0 "$pid" 2>/dev/null || break
                sleep 0.1
            done
            if kill -0 "$pid" 2>/dev/null; then kill -9 "$pid" 2>/dev/null || true; sleep 0.2; fi
        fi
        rm -f "$pidfile"
    done
    return 0
}
_telnovel_stop
unset -f _telnovel_stop
