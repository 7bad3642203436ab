-- Test accounts: sUserPass is the MD5 of "secret", or, for those that must change it (nAuthID 2),
-- the salted form of "old" that frmLogin.SendChangePWPacket sends.
INSERT INTO tAccounts (nEMID, sUsername, sUserPass, nAuthID, nStatus) VALUES
    (1, 'alice', '5ebe2294ecd0e0f08eab7690d2a6ee69', 3, 0),
    (2, 'carol', '5ebe2294ecd0e0f08eab7690d2a6ee69', 3, 0),
    (3, 'dave', '5ebe2294ecd0e0f08eab7690d2a6ee69', 0, 0),
    (4, 'eve', '5ebe2294ecd0e0f08eab7690d2a6ee69', 1, 0),
    (5, 'frank', 'de1bf77649e9a0ff6fc959450161fbbb', 2, 0),
    (6, 'grace', 'b97e7d1a44ff635df847f8a2797c363b', 2, 0),
    (7, 'ivan', '5ebe2294ecd0e0f08eab7690d2a6ee69', 3, 0);
