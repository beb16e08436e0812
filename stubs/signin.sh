# Stand-in for Windows sign-in: makes a Kerberos realm on 127.0.0.1 with this user and the
# service principals that SqlClient asks for (MSSQLSvc/localhost, and MSSQLSvc/localhost:14330
# for the tests), starts krb5kdc and gets the user's ticket.
# Source it from the project's root: . stubs/signin.sh
export KRB5_CONFIG=$PWD/stubs/krb5.conf KRB5_KDC_PROFILE=$PWD/stubs/kdc.conf KRB5CCNAME=FILE:/tmp/pingip-krb5/cc
if [ ! -f /tmp/pingip-krb5/principal ]; then
    mkdir -p /tmp/pingip-krb5
    kdb5_util create -s -P pingip-master >/dev/null
    kadmin.local -q "addprinc -randkey $(id -un)" >/dev/null 2>&1
    kadmin.local -q "ktadd -k /tmp/pingip-krb5/user.keytab $(id -un)" >/dev/null 2>&1
    kadmin.local -q "addprinc -randkey MSSQLSvc/localhost" >/dev/null 2>&1
    kadmin.local -q "addprinc -randkey MSSQLSvc/localhost:14330" >/dev/null 2>&1
fi
kill -0 "$(cat /tmp/pingip-krb5/kdc.pid 2>/dev/null)" 2>/dev/null || krb5kdc -P /tmp/pingip-krb5/kdc.pid
kinit -k -t /tmp/pingip-krb5/user.keytab "$(id -un)"
