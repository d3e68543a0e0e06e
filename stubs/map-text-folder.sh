#!/bin/bash
# Stands in for the Windows ODBC text driver "Microsoft Text-Treiber (*.txt; *.csv)" (Jet), which
# the program opens as  Driver={Microsoft Text-Treiber (*.txt; *.csv)};dbq=<folder>\  and then
# queries as  SELECT * FROM deeds.csv.
#
# Usage: stubs/map-text-folder.sh [source-folder]   (MariaDB must be running: see start.sh)
#        Without a folder it only registers the driver and the CONNECT engine.
#
# 1. Registers that driver name with unixODBC, pointing at MariaDB Connector/ODBC (libmaodbc.so).
#    With no server/user in the connection string the connector signs in to the local MariaDB as
#    the calling user (root) through the default socket; dbq is ignored.
# 2. Makes sure MariaDB's CONNECT engine is installed.
# 3. Maps every F.csv / F.txt file of the folder to the CONNECT table `F`.`csv` / `F`.`txt`
#    (database F), which reads the file in place: header line = column names, every column a
#    VARCHAR (leading zeros stay), empty fields read as NULL. Tables are dropped and re-created on
#    every run (dropping a CONNECT table leaves its file alone), so run it again after files change.
# Only one folder is mapped per file name at a time: mapping another folder that has a deeds.csv
# points deeds.csv at the new file.
set -e
[ -z "$1" ] || [ -d "$1" ] || { echo "usage: $0 [source-folder]" >&2; exit 2; }
DRIVER='Microsoft Text-Treiber (*.txt; *.csv)'

if ! odbcinst -q -d -n "$DRIVER" >/dev/null 2>&1; then
    lib=$(ls /usr/lib/*/odbc/libmaodbc.so /usr/lib/odbc/libmaodbc.so /usr/lib*/libmaodbc.so 2>/dev/null | head -1)
    [ -n "$lib" ] || { echo "libmaodbc.so not found (apt-get install odbc-mariadb)" >&2; exit 1; }
    printf '[%s]\nDescription=MariaDB Connector/ODBC standing in for the Jet text driver\nDriver=%s\nThreading=0\n' \
        "$DRIVER" "$lib" > /tmp/textdriver.ini
    odbcinst -i -d -r < /tmp/textdriver.ini >/dev/null
fi

sqlstr() { local s=${1//\\/\\\\}; printf "'%s'" "${s//\'/\'\'}"; }   # a quoted SQL string
sqlid()  { printf '`%s`' "${1//\`/\`\`}"; }                         # a quoted SQL name

sql="INSTALL PLUGIN IF NOT EXISTS connect SONAME 'ha_connect';"
shopt -s nullglob nocaseglob
files=()
if [ -n "$1" ]; then folder=$(cd "$1" && pwd); files=("$folder"/*.csv "$folder"/*.txt); fi
for file in "${files[@]}"; do
    [ -f "$file" ] || continue
    name=$(basename "$file"); stem=${name%.*}; ext=${name##*.}; ext=${ext,,}
    IFS= read -r header < "$file" || true
    header=${header#$'\xef\xbb\xbf'}; header=${header%$'\r'}
    # Split the header line at commas outside double quotes.
    cols=(); field=""; inq=0
    for ((i = 0; i < ${#header}; i++)); do
        c=${header:i:1}
        if [ "$c" = '"' ]; then inq=$((1 - inq))
        elif [ "$c" = ',' ] && [ $inq = 0 ]; then cols+=("$field"); field=""
        else field+=$c; fi
    done
    cols+=("$field")
    # MariaDB allows 65535 bytes per row (4 per utf8mb4 character): share that out.
    width=$((16000 / ${#cols[@]})); [ $width -gt 4000 ] && width=4000
    defs=""; declare -A seen=()
    for ((i = 0; i < ${#cols[@]}; i++)); do
        col=${cols[i]}; [ -n "$col" ] || col="F$((i + 1))"      # Jet names an unnamed column Fn
        key=${col,,}; [ -n "${seen[$key]}" ] && col="$col$((i + 1))"; seen[${col,,}]=1
        defs+="${defs:+, }$(sqlid "$col") VARCHAR($width)"
    done
    unset seen
    sql+="CREATE DATABASE IF NOT EXISTS $(sqlid "$stem");
DROP TABLE IF EXISTS $(sqlid "$stem").$(sqlid "$ext");
CREATE TABLE $(sqlid "$stem").$(sqlid "$ext") ($defs) ENGINE=CONNECT TABLE_TYPE=CSV
 FILE_NAME=$(sqlstr "$file") HEADER=1 QUOTED=1 SEP_CHAR=',' DATA_CHARSET='utf8' DEFAULT CHARSET=utf8mb4;
"
done
mysql -u root --batch -e "$sql"
