#!/bin/bash
# Starts the stand-ins for what EvteNia reaches on Windows (see the top of each file in stubs/):
#   SQL Server   -> stubs/sqlserver (TDS server on 127.0.0.1:1433, data kept in the local MariaDB)
#   Windows sign-in (Integrated Security=SSPI) -> gss-ntlmssp with NTLM_USER_FILE=stubs/ntlm_user
#   ODBC text driver "Microsoft Text-Treiber (*.txt; *.csv)" -> stubs/map-text-folder.sh
#   ClickOnce (System.Deployment) -> stubs/deployment, laid into a GAC prefix named by MONO_GAC_PREFIX
# It also exports MONO_IOMAP=all, so the program's backslash paths work under Mono.
#
# Usage:  source stubs/start.sh [source-folder]     (or: bash stubs/start.sh [source-folder])
# Safe to run again: what already runs is left running. Mono's SqlClient needs NTLM_USER_FILE in
# the environment of the program that opens the connection: `source` this script, or export it
# yourself:  export NTLM_USER_FILE=<repo>/stubs/ntlm_user
# To map another source folder later (and again after its files change), run the mapping alone:
#   stubs/map-text-folder.sh <folder>
# Stop with stubs/stop.sh. Logs: /tmp/sqlserver-standin.log, /tmp/mariadb.err.
# Port: SQLSERVER_STANDIN_PORT (default 1433).
# Debian packages: mono-complete mariadb-server mariadb-plugin-connect odbc-mariadb unixodbc
# gss-ntlmssp (and xvfb libgdiplus for the form); missing ones are installed with apt-get.

evtenia_start() {
    local stubs port pkgs missing exe i dll gac
    stubs=$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)
    port=${SQLSERVER_STANDIN_PORT:-1433}

    pkgs="mono-complete mariadb-server mariadb-plugin-connect odbc-mariadb unixodbc gss-ntlmssp xvfb libgdiplus"
    missing=$(for p in $pkgs; do dpkg -s "$p" >/dev/null 2>&1 || echo "$p"; done)
    if [ -n "$missing" ]; then
        echo "installing: $missing"
        apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $missing >/dev/null || return 1
    fi

    # MariaDB, without systemd. It runs as root so that CONNECT can read source files wherever the
    # caller can (mktemp -d folders are private); table names are case-insensitive as in SQL Server.
    if ! mysqladmin ping >/dev/null 2>&1; then
        mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
        [ -d /var/lib/mysql/mysql ] || mariadb-install-db --user=mysql >/dev/null || return 1
        # Started without the caller's open files beyond 0-2 (e.g. the test lock flock holds), so
        # the servers do not keep that lock after the caller ends.
        (for fd in $(ls /proc/$BASHPID/fd); do [ "$fd" -gt 2 ] && eval "exec $fd>&-"; done; setsid mysqld_safe --user=root --lower-case-table-names=1 --log-error=/tmp/mariadb.err >/tmp/mysqld_safe.log 2>&1 &)
        for i in $(seq 1 60); do mysqladmin ping >/dev/null 2>&1 && break; sleep 0.5; done
        mysqladmin ping >/dev/null 2>&1 || { echo "MariaDB did not start" >&2; return 1; }
    fi
    [ "$(mysql -N -e 'SELECT @@lower_case_table_names')" = 1 ] ||
        echo "warning: MariaDB runs without lower_case_table_names=1 (stubs/stop.sh, then start again)" >&2
    # root signs in through the socket (ODBC connector, mysql client) or with an empty password (stand-in).
    mysql -e "ALTER USER root@localhost IDENTIFIED VIA unix_socket OR mysql_native_password USING PASSWORD('')" || return 1
    # Each pooled SqlConnection of a client holds a stand-in session and so a MariaDB connection
    # (SQL Server allows 32767); a test run with many databases needs more than MariaDB's 151.
    mysql -e "SET GLOBAL max_connections = 1000" || return 1

    # The ODBC text driver name and the CONNECT engine (no folder: nothing mapped yet).
    "$stubs/map-text-folder.sh" || return 1

    # The SQL Server stand-in: built when its sources are newer than the program.
    exe="$stubs/sqlserver/bin/Release/net48/SqlServerStandIn.exe"
    if [ ! -f "$exe" ] || [ -n "$(find "$stubs/sqlserver" -maxdepth 1 -newer "$exe" \( -name '*.vb' -o -name '*.vbproj' \))" ]; then
        dotnet build -c Release "$stubs/sqlserver/SqlServerStandIn.vbproj" >/tmp/sqlserver-standin-build.log 2>&1 ||
            { tail -20 /tmp/sqlserver-standin-build.log >&2; return 1; }
    fi
    if ! (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; then
        (for fd in $(ls /proc/$BASHPID/fd); do [ "$fd" -gt 2 ] && eval "exec $fd>&-"; done; setsid mono "$exe" "$port" >>/tmp/sqlserver-standin.log 2>&1 & echo $! >/tmp/sqlserver-standin.pid)
        for i in $(seq 1 60); do (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null && break; sleep 0.5; done
        (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null || { echo "SQL Server stand-in did not start" >&2; return 1; }
    fi

    # ClickOnce stand-in: Mono's own System.Deployment is empty.
    dll="$stubs/deployment/bin/Release/net48/System.Deployment.dll"
    if [ ! -f "$dll" ] || [ -n "$(find "$stubs/deployment" -maxdepth 1 -newer "$dll" \( -name '*.vb' -o -name '*.vbproj' \))" ]; then
        dotnet build -c Release "$stubs/deployment/System.Deployment.vbproj" >/tmp/deployment-build.log 2>&1 ||
            { tail -20 /tmp/deployment-build.log >&2; return 1; }
    fi
    gac="$stubs/deployment/bin/gac/lib/mono/gac/System.Deployment/4.0.0.0__b03f5f7f11d50a3a"
    mkdir -p "$gac" && cp "$dll" "$gac/"

    export NTLM_USER_FILE="$stubs/ntlm_user"
    export MONO_GAC_PREFIX="$stubs/deployment/bin/gac"
    export MONO_IOMAP=all
    if [ -n "$1" ]; then "$stubs/map-text-folder.sh" "$1" || return 1; fi
    echo "stand-ins ready: SQL Server 127.0.0.1:$port, MariaDB, text driver${1:+ (mapped $1)}; NTLM_USER_FILE=$NTLM_USER_FILE MONO_GAC_PREFIX=$MONO_GAC_PREFIX"
}

evtenia_start "$@"
evtenia_status=$?
unset -f evtenia_start
# `return` when sourced, `exit` when run.
return $evtenia_status 2>/dev/null || exit $evtenia_status
