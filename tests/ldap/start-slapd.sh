#!/bin/bash
# Test LDAP server for Security/cAuthentification: a private slapd (Debian's slapd, mdb backend)
# on ldap://127.0.0.1:<free port>, with its config, database and pid file in DIR.
#   start-slapd.sh DIR          start it; prints the port (also in DIR/port)
#   start-slapd.sh --stop DIR   stop it and remove DIR
# Directory: dc=bellerix,dc=test. User cn=alice,ou=people,... (password in DIR/password),
# with the attributes cAuthentification reads: objectClass user, sAMAccountName, memberOf;
# groups Operators and Service under ou=groups list alice as member.
set -e
if [ "$1" = "--stop" ]; then
  [ -f "$2/slapd.pid" ] && kill "$(cat "$2/slapd.pid")" 2>/dev/null || true
  for i in $(seq 50); do [ -f "$2/slapd.pid" ] || break; sleep 0.1; done
  rm -rf "$2"; exit 0
fi
DIR=$(realpath -m "$1"); mkdir -p "$DIR/db"
SUFFIX="dc=bellerix,dc=test"; USER="cn=alice,ou=people,$SUFFIX"; PASSWORD="alice-Pw-7"
PORT=$(python3 -c 'import socket; s=socket.socket(); s.bind(("127.0.0.1",0)); print(s.getsockname()[1])')
cat > "$DIR/ad.schema" <<SCHEMA
attributetype ( 1.2.840.113556.1.4.221 NAME 'sAMAccountName' EQUALITY caseIgnoreMatch
  SYNTAX 1.3.6.1.4.1.1466.115.121.1.15 SINGLE-VALUE )
attributetype ( 1.2.840.113556.1.2.102 NAME 'memberOf' EQUALITY distinguishedNameMatch
  SYNTAX 1.3.6.1.4.1.1466.115.121.1.12 )
objectclass ( 1.2.840.113556.1.5.9 NAME 'user' SUP inetOrgPerson STRUCTURAL MAY ( sAMAccountName \$ memberOf ) )
SCHEMA
cat > "$DIR/slapd.conf" <<CONF
include /etc/ldap/schema/core.schema
include /etc/ldap/schema/cosine.schema
include /etc/ldap/schema/inetorgperson.schema
include $DIR/ad.schema
pidfile $DIR/slapd.pid
modulepath /usr/lib/ldap
moduleload back_mdb
database mdb
suffix "$SUFFIX"
rootdn "cn=admin,$SUFFIX"
directory $DIR/db
maxsize 10485760
access to attrs=userPassword by anonymous auth by self read by * none
access to * by users read by * none
CONF
# sAMAccountName holds the bind name: a simple bind to slapd takes a DN, not a short account name.
cat > "$DIR/data.ldif" <<LDIF
dn: $SUFFIX
objectClass: dcObject
objectClass: organization
dc: bellerix
o: bellerix test

dn: ou=people,$SUFFIX
objectClass: organizationalUnit
ou: people

dn: ou=groups,$SUFFIX
objectClass: organizationalUnit
ou: groups

dn: $USER
objectClass: user
cn: alice
sn: Alice
sAMAccountName: $USER
userPassword: $(slappasswd -s "$PASSWORD")
memberOf: cn=Operators,ou=groups,$SUFFIX
memberOf: cn=Service,ou=groups,$SUFFIX

dn: cn=Operators,ou=groups,$SUFFIX
objectClass: groupOfNames
cn: Operators
member: $USER

dn: cn=Service,ou=groups,$SUFFIX
objectClass: groupOfNames
cn: Service
member: $USER
LDIF
slapadd -q -f "$DIR/slapd.conf" -l "$DIR/data.ldif"
slapd -f "$DIR/slapd.conf" -h "ldap://127.0.0.1:$PORT/"
UP=
for i in $(seq 100); do
  ldapwhoami -x -H "ldap://127.0.0.1:$PORT" -D "$USER" -w "$PASSWORD" >/dev/null 2>&1 && { UP=1; break; }; sleep 0.1
done
[ -n "$UP" ] || { echo "slapd did not answer on port $PORT" >&2; bash "$0" --stop "$DIR"; exit 1; }
echo "$PASSWORD" > "$DIR/password"; echo "$PORT" > "$DIR/port"; echo "$PORT"
