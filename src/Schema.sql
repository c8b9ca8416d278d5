CREATE TABLE Users (
    UserID uniqueidentifier NOT NULL PRIMARY KEY,
    UserName varchar(50),
    UserPassword varchar(50),
    UserIsActive bit
);
CREATE TABLE Products (
    ProductID uniqueidentifier NOT NULL PRIMARY KEY,
    ProductBarcode varchar(50),
    ProductDescription varchar(100),
    ProductCost numeric(18, 2)
);
CREATE TABLE Stocktake (
    StocktakeID uniqueidentifier NOT NULL PRIMARY KEY,
    StocktakeDate datetime,
    StocktakeNoOfItems int,
    StocktakeTotalCost numeric(18, 2),
    StocktakeIsExported bit,
    StocktakeIsViewed bit
);
CREATE TABLE StocktakeDetail (
    StocktakeDetailID uniqueidentifier NOT NULL PRIMARY KEY,
    StocktakeID uniqueidentifier,
    StocktakeDetailDate datetime,
    ProductID uniqueidentifier,
    StocktakeDetailWeight numeric(18, 3),
    StocktakeDetailQty int,
    StocktakeDetailCost numeric(18, 2),
    StocktakeDetailUploadDate datetime
);
