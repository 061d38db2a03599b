-- Seed: three sites (MOBILE has a blank description) and users with their passwords.
INSERT INTO Sites (SI_ID, Code, Description) VALUES
    (1, 'HQ', 'Headquarters'),
    (2, 'EAST', 'East Precinct'),
    (3, 'MOBILE', '');

INSERT INTO Users (U_ID, UserName, Password) VALUES
    (1, 'officer', 'badge123'),
    (2, 'clerk', 'records1'),
    (3, 'admin', 'admin');

INSERT INTO UserSites (U_ID, SI_ID) VALUES
    (1, 1), (1, 2), (1, 3),
    (2, 1),
    (3, 1), (3, 2), (3, 3);
