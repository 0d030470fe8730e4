#!/bin/bash
# Setup for stubs/cloud_api_server.py, the stand-in for the cloud APIs of 005's routines 10, 13 and 14.
#   cloud_api_setup.sh setup     makes a local CA and a server certificate for the names the code calls (and 127.0.0.1),
#                                points those names at 127.0.0.1 with one marked line in /etc/hosts and makes Mono trust the CA
#   cloud_api_setup.sh teardown  removes the hosts line and Mono's trust file again
# Needs root (hosts file, Mono's machine store). The server's certificate ends up in /tmp/dranolia-cloud/server.pem.
dir=/tmp/dranolia-cloud
names="api.mypurecloud.ie login.mypurecloud.ie login.microsoftonline.com graph.microsoft.com"
mark="# dranolia-cloud-stand-in"
trust=/usr/share/.mono/new-certs/Trust
case "$1" in
setup)
  mkdir -p $dir
  if [ ! -f $dir/server.pem ]; then
    openssl req -x509 -newkey rsa:2048 -nodes -keyout $dir/ca.key -out $dir/ca.crt -days 30 -subj "/CN=Dranolia cloud stand-in CA" 2>/dev/null
    openssl req -newkey rsa:2048 -nodes -keyout $dir/server.key -out $dir/server.csr -subj "/CN=cloud stand-in" 2>/dev/null
    # 127.0.0.1 (VOIP NOW's PBX address) also as a DNS name: Mono's check matches an address only that way.
    echo "subjectAltName=$(printf 'DNS:%s,' $names 127.0.0.1)IP:127.0.0.1" > $dir/san.ext
    openssl x509 -req -in $dir/server.csr -CA $dir/ca.crt -CAkey $dir/ca.key -CAcreateserial -days 30 -extfile $dir/san.ext -out $dir/server.crt 2>/dev/null
    cat $dir/server.crt $dir/server.key > $dir/server.pem
  fi
  grep -q "$mark" /etc/hosts || echo "127.0.0.1 $names $mark" >> /etc/hosts
  mkdir -p $trust
  ls $trust > $dir/trust.before
  cert-sync --quiet $dir/ca.crt
  ls $trust | grep -vxFf $dir/trust.before >> $dir/trust.added
  ;;
teardown)
  grep -v "$mark" /etc/hosts > $dir/hosts && cat $dir/hosts > /etc/hosts
  [ -f $dir/trust.added ] && (cd $trust && rm -f $(cat $dir/trust.added)) && rm -f $dir/trust.added
  true
  ;;
esac
