-- The accounts that LoginServer reads and writes. nAuthID: 0 banned, 1 not yet validated,
-- 2 must change its password, 3 password changed; any other value logs in as usual.
-- sUserPass: the lower-case MD5 hex of the password, as the client sends it.
CREATE TABLE tAccounts (
    nEMID INTEGER NOT NULL PRIMARY KEY,
    sUsername NVARCHAR(50) NOT NULL UNIQUE,
    sUserPass NVARCHAR(64) NOT NULL,
    nAuthID INTEGER NOT NULL,
    nStatus INTEGER NOT NULL
);
