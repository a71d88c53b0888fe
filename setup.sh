#!/usr/bin/env bash
# Sourced by test.sh and start.sh: installs what ValviZa needs on Debian, builds it, and starts
# the database server with ValviZa's two databases. Idempotent; run as root.
set -euo pipefail
ROOT=$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)
export MONO_IOMAP=all LANG=pt_BR.UTF-8 DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1
APP="$ROOT/src/bin/Debug/net48"
PACKAGES="mono-complete mariadb-server mariadb-client xvfb xauth fonts-font-awesome gcc ca-certificates-mono socat openssl"

if ! dpkg -s $PACKAGES >/dev/null 2>&1; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $PACKAGES >/dev/null
fi

# kernel32's INI functions (cConfig_Ini) from the native stand-in, mapped for every mono process.
gcc -shared -fPIC -O2 -o /usr/local/lib/libvalviza-kernel32.so "$ROOT/stubs/kernel32/profile.c"
mkdir -p ~/.mono
cat > ~/.mono/config <<'XML'
<configuration>
  <dllmap dll="i:kernel32.dll">
    <dllentry dll="/usr/local/lib/libvalviza-kernel32.so" name="GetPrivateProfileStringA" target="GetPrivateProfileStringA"/>
    <dllentry dll="/usr/local/lib/libvalviza-kernel32.so" name="WritePrivateProfileStringA" target="WritePrivateProfileStringA"/>
  </dllmap>
</configuration>
XML

# The terminal's identity: HKLM\SOFTWARE\Microsoft\Cryptography MachineGuid in Mono's registry.
if ! grep -rqs MachineGuid /etc/mono/registry/LocalMachine; then
  guid=$(sed -E 's/(.{8})(.{4})(.{4})(.{4})(.{12})/\1-\2-\3-\4-\5/' /etc/machine-id)
  csharp -e "Microsoft.Win32.Registry.SetValue(@\"HKEY_LOCAL_MACHINE\\SOFTWARE\\Microsoft\\Cryptography\", \"MachineGuid\", \"$guid\");" >/dev/null
fi

# MariaDB in its own data folder on 127.0.0.1:3306 and Debian's default socket.
DATA=/var/lib/valviza-mariadb
mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
cat > /etc/valviza-mariadb.cnf <<CNF
[mysqld]
datadir=$DATA
socket=/run/mysqld/mysqld.sock
port=3306
bind-address=127.0.0.1
lower_case_table_names=1
user=mysql
CNF
if [ ! -d "$DATA/mysql" ]; then
  mariadb-install-db --defaults-file=/etc/valviza-mariadb.cnf >/dev/null
fi
if ! mariadb-admin --socket=/run/mysqld/mysqld.sock ping >/dev/null 2>&1; then
  (setsid mariadbd --defaults-file=/etc/valviza-mariadb.cnf >/var/log/valviza-mariadb.log 2>&1 &)
  for _ in $(seq 60); do mariadb-admin --socket=/run/mysqld/mysqld.sock ping >/dev/null 2>&1 && break; sleep 1; done
fi
mariadb --socket=/run/mysqld/mysqld.sock <<SQL
CREATE USER IF NOT EXISTS '<DB_USER>'@'localhost' IDENTIFIED BY '<DB_PASSWORD>';
CREATE USER IF NOT EXISTS '<DB_USER>'@'127.0.0.1' IDENTIFIED BY '<DB_PASSWORD>';
GRANT ALL PRIVILEGES ON *.* TO '<DB_USER>'@'localhost';
GRANT ALL PRIVILEGES ON *.* TO '<DB_USER>'@'127.0.0.1';
CREATE DATABASE IF NOT EXISTS veltatia;
CREATE DATABASE IF NOT EXISTS gestornet;
SQL
for db in veltatia gestornet; do mariadb --socket=/run/mysqld/mysqld.sock "$db" < "$ROOT/src/schema.sql"; done

dotnet build "$ROOT/src/ValviZa.vbproj" -nologo -v q
[ -f "$APP/GestorNet.ini" ] || printf '[GestorNet]\r\nBDCliente=gestornet\r\n' > "$APP/GestorNet.ini"

# The outside services: stubs/Servidor on 127.0.0.1:80, with socat's TLS in front of it on 443
# under a certificate from a local CA that the system (and so Mono) trusts.
export VALVIZA_STANDIN=/var/lib/valviza-standin
NAMES="wsi.updates-server.example www.updates-server.example mailservice.example upload.uploadcare.com"
grep -q "valviza stand-in" /etc/hosts || echo "127.0.0.1 $NAMES # valviza stand-in" >> /etc/hosts
TLS=$VALVIZA_STANDIN/tls
mkdir -p "$TLS"
if [ ! -f "$TLS/server.pem" ]; then
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=ValviZa stand-in CA" \
    -keyout "$TLS/ca.key" -out "$TLS/ca.crt" 2>/dev/null
  openssl req -newkey rsa:2048 -nodes -subj "/CN=www.updates-server.example" -keyout "$TLS/server.key" -out "$TLS/server.csr" 2>/dev/null
  printf 'subjectAltName=DNS:www.updates-server.example,DNS:upload.uploadcare.com\n' > "$TLS/san.ext"
  openssl x509 -req -in "$TLS/server.csr" -CA "$TLS/ca.crt" -CAkey "$TLS/ca.key" -CAcreateserial -days 3650 \
    -extfile "$TLS/san.ext" -out "$TLS/server.crt" 2>/dev/null
  cat "$TLS/server.key" "$TLS/server.crt" > "$TLS/server.pem"
  cp "$TLS/ca.crt" /usr/local/share/ca-certificates/valviza-standin.crt
  update-ca-certificates >/dev/null 2>&1
fi
dotnet build "$ROOT/stubs/Servidor/Servidor.vbproj" -nologo -v q -o "$VALVIZA_STANDIN/bin" >/dev/null
# The updates site: unrar.dll and mysqldump.exe are placeholders (unpacking uses SharpCompress, and
# the Windows mysqldump's folder can't exist here); the product's archive holds this build.
# Like the real files, each is larger than a FileStream's 4 KiB buffer: WebClient reports 100%
# before it closes the file, and Web_Down deletes a file that is still empty then.
mkdir -p "$VALVIZA_STANDIN/Downs/DLLs" "$VALVIZA_STANDIN/Downs/App/mysqldump" "$VALVIZA_STANDIN/Downs/Executaveis/ValviZa"
head -c 65536 <(yes "stand-in for unrar.dll") > "$VALVIZA_STANDIN/Downs/DLLs/unrar.dll"
head -c 65536 <(yes "stand-in for mysqldump.exe") > "$VALVIZA_STANDIN/Downs/App/mysqldump/mysqldump.exe"
cp "$APP/ValviZa.exe" "$APP/ValviZa.exe.config" "$VALVIZA_STANDIN/Downs/Executaveis/ValviZa/"
listening() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }
if ! listening 80; then
  (setsid mono "$VALVIZA_STANDIN/bin/Servidor.exe" "$VALVIZA_STANDIN" >>/var/log/valviza-standin.log 2>&1 &)
fi
if ! listening 443; then
  (setsid socat "OPENSSL-LISTEN:443,reuseaddr,fork,cert=$TLS/server.pem,verify=0" TCP:127.0.0.1:80 >>/var/log/valviza-standin.log 2>&1 &)
fi
for _ in $(seq 30); do listening 80 && listening 443 && break; sleep 0.5; done
