# Stand-in for SQL Server, for running TelnoVel where SQL Server cannot be had.
#
# Source it from bash, from any folder:   . stubs/sqlserver/start.sh
# It sets up a private Kerberos realm (so SqlClient's "Integrated Security=SSPI" can log in),
# builds the stand-in when needed, creates the two SQLite databases from destination.sql and
# source.sql when their files are missing, starts the stand-in on 127.0.0.1 and exports:
#   KRB5_CONFIG, KRB5CCNAME, KRB5_KDC_PROFILE   (mono must run with these)
#   TELNOVEL_SOURCE_DB=ZalberixSource, TELNOVEL_DEST_DB=ZalberixDest
#   TELNOVEL_RUN (the private run folder), TELNOVEL_SQL_PORT, TELNOVEL_DATA (the database folder)
# Sourcing it again while everything runs only exports the variables again.
# Settings (environment): TELNOVEL_RUN (default /tmp/telnovel), TELNOVEL_KDC_PORT (8888),
# TELNOVEL_SQL_PORT (1433), TELNOVEL_REALM (TELNOVEL.TEST), TELNOVEL_SQL_LOG (true: the stand-in
# logs every statement to $TELNOVEL_RUN/sqlserver.log). Stop everything with stop.sh.

_telnovel_alive() {
    local pid
    [ -f "$1" ] || return 1
    pid=$(cat "$1" 2>/dev/null) || return 1
    [ -n "$pid" ] && kill -0 "$pid" 2>/dev/null
}

# Stops the process in pid file $1: TERM, then KILL when it is still there after 5 seconds.
_telnovel_kill() {
    local pid i
    _telnovel_alive "$1" || return 0
    pid=$(cat "$1")
    kill "$pid" 2>/dev/null || true
    for i in $(seq 1 50); do
        kill -0 "$pid" 2>/dev/null || return 0
        sleep 0.1
    done
    kill -9 "$pid" 2>/dev/null || true
    sleep 0.2
    return 0
}

_telnovel_port_open() {
    (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null
}

_telnovel_start() {
    local here run realm kdcport sqlport data exe keytab db sqlfile i newer
    here=$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd) || return 1
    run=${TELNOVEL_RUN:-/tmp/telnovel}
    realm=${TELNOVEL_REALM:-TELNOVEL.TEST}
    kdcport=${TELNOVEL_KDC_PORT:-8888}
    sqlport=${TELNOVEL_SQL_PORT:-1433}
    data=$run/data
    keytab=$run/telnovel.keytab

    export TELNOVEL_RUN=$run TELNOVEL_SQL_PORT=$sqlport TELNOVEL_DATA=$data
    export KRB5_CONFIG=$run/krb5.conf KRB5_KDC_PROFILE=$run/kdc.conf KRB5CCNAME=FILE:$run/krb5cc
    export TELNOVEL_SOURCE_DB=ZalberixSource TELNOVEL_DEST_DB=ZalberixDest

    for i in kdb5_util kadmin.local krb5kdc kinit klist sqlite3 mono dotnet; do
        if ! command -v "$i" >/dev/null 2>&1; then
            echo "start.sh: $i is missing (Debian packages: krb5-kdc krb5-admin-server krb5-user sqlite3 libsqlite3-0 mono-runtime)" >&2
            return 1
        fi
    done
    mkdir -p "$run/krb5kdc" "$data" /tmp/telnovel/resources || return 1

    # --- Kerberos realm: KDC on 127.0.0.1:$kdcport, user telnovel, and the SQL Server service as
    # MSSQLSvc/localhost:$sqlport and MSSQLSvc/localhost (Mono's GSSAPI name drops the port)
    cat > "$KRB5_CONFIG.new" <<EOF || return 1
[libdefaults]
    default_realm = $realm
    rdns = false
    dns_canonicalize_hostname = false
    dns_lookup_kdc = false
    dns_lookup_realm = false
[realms]
    $realm = {
        kdc = 127.0.0.1:$kdcport
    }
[domain_realm]
    localhost = $realm
EOF
    cat > "$KRB5_KDC_PROFILE.new" <<EOF || return 1
[kdcdefaults]
    kdc_ports = $kdcport
    kdc_tcp_ports = $kdcport
[realms]
    $realm = {
        database_name = $run/krb5kdc/principal
        key_stash_file = $run/krb5kdc/stash
        acl_file = $run/krb5kdc/kadm5.acl
        kdc_ports = $kdcport
        kdc_tcp_ports = $kdcport
    }
[logging]
    kdc = FILE:$run/krb5kdc.log
EOF
    for i in "$KRB5_CONFIG" "$KRB5_KDC_PROFILE"; do
        if cmp -s "$i.new" "$i"; then rm -f "$i.new"; else mv -f "$i.new" "$i" || return 1; fi
    done
    if [ ! -f "$run/krb5kdc/principal" ]; then
        kdb5_util create -s -r "$realm" -P telnovel-kdc-master >"$run/kdc-setup.log" 2>&1 || { cat "$run/kdc-setup.log" >&2; return 1; }
        kadmin.local -r "$realm" -q "addprinc -randkey telnovel@$realm" >>"$run/kdc-setup.log" 2>&1 || return 1
        rm -f "$keytab" "$run"/krb5kdc/spn-*
    fi
    if [ ! -f "$keytab" ]; then
        kadmin.local -r "$realm" -q "ktadd -k $keytab telnovel@$realm" >>"$run/kdc-setup.log" 2>&1 || return 1
    fi
    if [ ! -f "$run/krb5kdc/spn-$sqlport" ]; then
        kadmin.local -r "$realm" -q "addprinc -randkey MSSQLSvc/localhost:$sqlport@$realm" >>"$run/kdc-setup.log" 2>&1 || return 1
        kadmin.local -r "$realm" -q "addprinc -randkey MSSQLSvc/localhost@$realm" >>"$run/kdc-setup.log" 2>&1 || return 1
        : > "$run/krb5kdc/spn-$sqlport"
    fi
    if ! _telnovel_alive "$run/krb5kdc.pid"; then
        krb5kdc -P "$run/krb5kdc.pid" >>"$run/kdc-setup.log" 2>&1 || { echo "start.sh: krb5kdc did not start, see $run/kdc-setup.log and $run/krb5kdc.log" >&2; return 1; }
    fi
    if ! klist -s 2>/dev/null; then
        for i in 1 2 3 4 5 6 7 8 9 10; do
            kinit -k -t "$keytab" "telnovel@$realm" 2>/dev/null && break
            sleep 0.5
        done
        klist -s 2>/dev/null || { echo "start.sh: kinit failed (KDC on 127.0.0.1:$kdcport)" >&2; return 1; }
    fi

    # --- build the stand-in when its exe is missing or older than its sources
    exe=$here/bin/Release/net48/SqlServerStandIn.exe
    newer=
    [ -f "$exe" ] && newer=$(find "$here" -maxdepth 1 \( -name '*.vb' -o -name '*.vbproj' -o -name 'App.config' \) -newer "$exe" 2>/dev/null)
    if [ ! -f "$exe" ] || [ -n "$newer" ]; then
        if ! dotnet build "$here/SqlServerStandIn.vbproj" -c Release -nologo -v q >"$run/build.log" 2>&1; then
            cat "$run/build.log" >&2
            echo "start.sh: building the SQL Server stand-in failed" >&2
            return 1
        fi
        # a running stand-in is from older sources: restart it
        _telnovel_kill "$run/sqlserver.pid"
    fi

    # --- the databases, from the schema files, when their files are missing
    for db in "ZalberixSource:source.sql" "ZalberixDest:destination.sql"; do
        sqlfile=$here/${db#*:}
        db=${db%%:*}
        [ -f "$data/$db.db" ] && continue
        if [ ! -f "$sqlfile" ]; then
            echo "start.sh: $sqlfile is missing, so database $db was not created" >&2
            continue
        fi
        rm -f "$data/$db.db.new"
        if ! sqlite3 -bail "$data/$db.db.new" < "$sqlfile" >"$run/schema-$db.log" 2>&1; then
            cat "$run/schema-$db.log" >&2
            rm -f "$data/$db.db.new"
            echo "start.sh: creating database $db from $sqlfile failed" >&2
            return 1
        fi
        mv "$data/$db.db.new" "$data/$db.db" || return 1
    done

    # --- the stand-in itself (one that runs but does not answer, e.g. while stopping, is replaced)
    if _telnovel_alive "$run/sqlserver.pid" && ! _telnovel_port_open "$sqlport"; then
        _telnovel_kill "$run/sqlserver.pid"
    fi
    if ! _telnovel_alive "$run/sqlserver.pid"; then
        if _telnovel_port_open "$sqlport"; then
            echo "start.sh: port $sqlport is already taken by another program" >&2
            return 1
        fi
        nohup mono "$exe" "Port=$sqlport" "DataFolder=$data" "LogStatements=${TELNOVEL_SQL_LOG:-false}" >>"$run/sqlserver.log" 2>&1 </dev/null &
        echo $! > "$run/sqlserver.pid"
    fi
    for i in $(seq 1 150); do
        _telnovel_port_open "$sqlport" && return 0
        _telnovel_alive "$run/sqlserver.pid" || break
        sleep 0.2
    done
    echo "start.sh: the SQL Server stand-in is not accepting connections on port $sqlport, see $run/sqlserver.log" >&2
    return 1
}

_telnovel_start
_telnovel_rc=$?
unset -f _telnovel_start _telnovel_alive _telnovel_kill _telnovel_port_open
if [ "$_telnovel_rc" -ne 0 ]; then
    unset _telnovel_rc
    return 1 2>/dev/null || exit 1
fi
unset _telnovel_rc
