-- The tables the Offers Report reads and writes. Keys are VARCHAR, so they come back as strings.
CREATE TABLE Contacts (
    ContactId VARCHAR(36) NOT NULL PRIMARY KEY,
    DisplayName VARCHAR(100),
    Company VARCHAR(100)
);

CREATE TABLE Users (
    Username VARCHAR(50) NOT NULL PRIMARY KEY
);

CREATE TABLE Offers (
    OfferId VARCHAR(36) NOT NULL PRIMARY KEY,
    ShortlistId VARCHAR(36),
    Position VARCHAR(100),
    DateOffered DATETIME,
    Currency VARCHAR(3),
    SalaryOffered DECIMAL(12, 2),
    Benefits VARCHAR(255),
    OfferStatus VARCHAR(30),
    Username VARCHAR(50)
);

CREATE TABLE CandidatesList2 (
    ShortlistId VARCHAR(36) NOT NULL,
    ContactId VARCHAR(36) NOT NULL,
    Company VARCHAR(100),
    OfferId VARCHAR(36),
    PRIMARY KEY (ShortlistId, ContactId)
);
