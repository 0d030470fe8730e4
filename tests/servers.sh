#!/bin/bash
# Starts (servers.sh start) or stops (servers.sh stop) the real servers the tests use, all on 127.0.0.1:
#   FTPS 8904 (001, user bulkuser / the serial LCUSERIAL0000001, root /srv/ftps)
#   FTP 2121  (003, user pbxftp / pbxpass, root /srv/ftp)
#   sshd 2222 (003 sFTP, user pbxsftp / pbxpass, chroot /srv/sftp)
#   MariaDB 3306 and PostgreSQL 5432 (004, user cdr / cdrpass, database pbx)
# and readies the cloud API stand-in's certificate, hosts line and trust (005; the tests start the stand-in).
here=$(cd "$(dirname "$0")" && pwd)
run=/tmp/dranolia-servers
case "$1" in
start)
  mkdir -p $run /srv/ftps /srv/ftp /srv/sftp /run/sshd
  [ -f $run/cert.pem ] || openssl req -x509 -newkey rsa:2048 -nodes -keyout $run/cert.pem -out $run/cert.pem -days 30 -subj /CN=localhost 2>/dev/null
  /usr/bin/python3 "$here/ftp_server.py" 8904 /srv/ftps bulkuser LCUSERIAL0000001 $run/cert.pem > $run/ftps.log 2>&1 & echo $! > $run/ftps.pid
  /usr/bin/python3 "$here/ftp_server.py" 2121 /srv/ftp pbxftp pbxpass > $run/ftp.log 2>&1 & echo $! > $run/ftp.pid
  id pbxsftp >/dev/null 2>&1 || useradd -M pbxsftp
  echo 'pbxsftp:pbxpass' | chpasswd
  chown root:root /srv/sftp; chmod 755 /srv /srv/sftp
  [ -f $run/hostkey ] || ssh-keygen -q -t ed25519 -N '' -f $run/hostkey
  printf 'Port 2222\nListenAddress 127.0.0.1\nHostKey %s\nPidFile none\nPasswordAuthentication yes\nSubsystem sftp internal-sftp\nMatch User pbxsftp\n  ChrootDirectory /srv/sftp\n  ForceCommand internal-sftp\n' $run/hostkey > $run/sshd_config
  /usr/sbin/sshd -D -e -f $run/sshd_config > $run/sshd.log 2>&1 & echo $! > $run/sshd.pid
  mkdir -p /run/mysqld; chown mysql:mysql /run/mysqld
  /usr/sbin/mariadbd --user=mysql --bind-address=127.0.0.1 --port=3306 > $run/mariadb.log 2>&1 & echo $! > $run/mariadb.pid
  pg_ctlcluster 15 main start
  for i in $(seq 1 60); do timeout 2 mysqladmin ping >/dev/null 2>&1 && break; sleep 1; done
  mysql -e "CREATE DATABASE IF NOT EXISTS pbx; CREATE USER IF NOT EXISTS 'cdr'@'127.0.0.1' IDENTIFIED BY 'cdrpass'; GRANT ALL ON pbx.* TO 'cdr'@'127.0.0.1';"
  su postgres -c "psql -tc \"SELECT 1 FROM pg_roles WHERE rolname='cdr'\"" | grep -q 1 || su postgres -c "psql -c \"CREATE USER cdr PASSWORD 'cdrpass'\""
  su postgres -c "psql -tc \"SELECT 1 FROM pg_database WHERE datname='pbx'\"" | grep -q 1 || su postgres -c "createdb -O cdr pbx"
  bash "$here/../stubs/cloud_api_setup.sh" setup
  sleep 1
  ;;
stop)
  for p in ftps ftp sshd mariadb; do [ -f $run/$p.pid ] && kill $(cat $run/$p.pid) 2>/dev/null; rm -f $run/$p.pid; done
  pkill -f "$here/ftp_server.py"; pkill -f "sshd -D -e -f $run/sshd_config"; timeout 10 mysqladmin shutdown 2>/dev/null
  pg_ctlcluster 15 main stop 2>/dev/null
  bash "$here/../stubs/cloud_api_setup.sh" teardown
  true
  ;;
esac
