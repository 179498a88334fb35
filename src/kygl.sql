-- The kygl database's user table, read by LoginVerifier.CheckPermission.
CREATE TABLE ky_user (
    id serial PRIMARY KEY,
    userbh varchar(10) NOT NULL,
    name varchar(30),
    mm varchar(30),
    ip varchar(255),
    tzm varchar(30),
    cookname varchar(30),
    quanxian varchar(255),
    cooktimeout integer
);
