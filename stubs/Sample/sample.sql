-- Sample data for tries of the main program with the stand-ins (stubs/Sample/start.sh); run into the
-- database after 002_JallevexDataBox2/sql/JallevexDS.sql. The web service address (databoxSettings.WS)
-- is the ISDS stand-in on loopback port 18080, and the two accounts are the users of
-- stubs/ISDS/sample-state.xml: jnovak01 (box fo2ab7c) and stavby01 (box po5xk3d). Pwd holds each
-- password as the program stores it (ConfigAccount.PwdCrypted).
GO
UPDATE databoxSettings SET WS = 'http://127.0.0.1:18080'
GO
INSERT INTO databoxAccounts (DataBoxId, Owner, Disabled, IsOVM, UserName, Pwd, DoVlastnichRukou, TestDS, VoDZURL, LimitProObycejneZpravy, OdesilatVODZ, AutomatickyStahovatVODZ)
VALUES ('fo2ab7c', 'Jan Novák', 0, 0, 'jnovak01', 0x5472EE7AD37D2B303627AE6E9AAFC607BE622FD1DEFA6EE9F4F710A0F888E4FEBED7FA6FD8860DA0929F70256633A1821328A8482C35242F545C5DE0F348ECEBD6E2D8C82CC710A19CA864DFF58239624B250348D1FE28E441E7F77C1C86971C, 0, 0, 'http://127.0.0.1:18080/DS/vodz', 20971520, 1, 1)
GO
INSERT INTO databoxAccounts (DataBoxId, Owner, Disabled, IsOVM, UserName, Pwd, DoVlastnichRukou, TestDS, VoDZURL, LimitProObycejneZpravy, OdesilatVODZ, AutomatickyStahovatVODZ)
VALUES ('po5xk3d', 'Stavby Morava s.r.o.', 0, 0, 'stavby01', 0x5472EE7AD37D2B307D3D84B3EC711FFEEB85E566EAFDFFA5E536007489AE77D0B221DF0203B27A91B4E43E107C0E9594316A8F5B8AAFCAA53BDE3ED6338DEB6E5D056B583DE990F7C976FFF7DF17E831BDE791E3781C0C01B1468D06AE7CACB8, 0, 0, 'http://127.0.0.1:18080/DS/vodz', 20971520, 1, 1)
GO
