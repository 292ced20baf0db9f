-- Sample data for the Offers Report stand-in database. Dates count from this week's Monday, so
-- the report shows the same rows on any day. Running it again puts the data back as it was.
DELETE FROM CandidatesList2;
DELETE FROM Offers;
DELETE FROM Users;
DELETE FROM Contacts;

SET @monday = CURDATE() - INTERVAL WEEKDAY(CURDATE()) DAY;

INSERT INTO Users (Username) VALUES ('anna'), ('annabel'), ('bob'), ('o''neil');

INSERT INTO Contacts (ContactId, DisplayName, Company) VALUES
    ('c1', 'Carol Smith', 'Acme'),
    ('c2', 'Dan Jones', 'Globex'),
    ('c3', 'Erin Brown', 'Initech'),
    ('c4', 'Frank White', 'Umbrella'),
    ('c5', 'Grace Green', 'Hooli'),
    ('c6', 'Hank Black', 'Stark');

INSERT INTO Offers (OfferId, ShortlistId, Position, DateOffered, Currency, SalaryOffered, Benefits, OfferStatus, Username) VALUES
    ('o1', 's1', 'Developer', @monday, 'GBP', 50000, 'Pension', 'Offered', 'anna'),
    ('o2', 's2', 'Tester', @monday + INTERVAL 6 DAY + INTERVAL '23:30' HOUR_MINUTE, 'EUR', 42000, 'Car', 'Offered', 'annabel'),
    ('o3', 's3', 'Analyst', @monday + INTERVAL 2 DAY + INTERVAL 12 HOUR, 'USD', 61000, 'Health', 'Accepted', 'bob'),
    ('o4', 's4', 'Manager', @monday + INTERVAL 1 DAY + INTERVAL 10 HOUR, 'GBP', 70000, 'Bonus', 'Offered', 'o''neil'),
    ('o5', 's5', 'Designer', @monday - INTERVAL 1 HOUR, 'GBP', 45000, 'None', 'Declined', 'bob'),
    ('o6', 's6', 'Architect', @monday + INTERVAL 7 DAY, 'USD', 90000, 'Shares', 'Offered', 'anna');

INSERT INTO CandidatesList2 (ShortlistId, ContactId, Company, OfferId) VALUES
    ('s1', 'c1', 'Acme', 'o1'),
    ('s1', 'c6', 'Acme', NULL),
    ('s2', 'c2', 'Globex', 'o2'),
    ('s3', 'c3', 'Initech', 'o3'),
    ('s4', 'c4', 'Umbrella', 'o4'),
    ('s5', 'c5', 'Hooli', 'o5'),
    ('s6', 'c1', 'Stark', 'o6');
