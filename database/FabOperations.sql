-- FabOperations (PostgreSQL; each stored procedure is a function of the same name and parameter
-- names).

-- What the given T-SQL needs to run unchanged: + on text, ISNULL, the SQL Server collation.
CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);
CREATE FUNCTION isnull(anycompatible, anycompatible) RETURNS anycompatible LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2)';
CREATE COLLATION sql_latin1_general_cp1_ci_as (provider = icu, locale = 'und-u-ks-level2', deterministic = false);

-- Reference data: the modification states of orders, items and purchase orders, the pricing
-- types (cost calculators) and the expense types.
CREATE TABLE ModStates (
    modStateID int PRIMARY KEY,
    Description varchar(50) NOT NULL
);
INSERT INTO ModStates VALUES (1, 'Active'), (4, 'Proposed'), (9, 'Web Proposal'), (10, 'Confirmed');

CREATE TABLE CostCalculatorType (
    Type char(1) PRIMARY KEY,
    Description varchar(50) NOT NULL
);
INSERT INTO CostCalculatorType VALUES ('C', 'Cost'), ('W', 'Wholesale'), ('R', 'Retail');

CREATE TABLE ExpenseTypes (
    ExpenseTypeID serial PRIMARY KEY,
    ExpenseTypeDescription varchar(50) NOT NULL
);
INSERT INTO ExpenseTypes (ExpenseTypeDescription) VALUES ('Travel'), ('Meals'), ('Lodging'), ('Materials');

CREATE TABLE Users (
    UserID varchar(20) PRIMARY KEY,
    FirstName varchar(50),
    LastName varchar(50),
    Email varchar(100),
    IsSales boolean NOT NULL DEFAULT false,
    Active boolean NOT NULL DEFAULT true
);

CREATE TABLE Customer (
    CustomerID serial PRIMARY KEY,
    CustomerName varchar(50) NOT NULL
);

CREATE TABLE Addresses (
    AddressID serial PRIMARY KEY,
    CustomerID int REFERENCES Customer,
    AddressLine1 varchar(255),
    AddressLine2 varchar(255),
    City varchar(50),
    State varchar(50),
    Zip varchar(20),
    Country varchar(50),
    IsPrimary boolean NOT NULL DEFAULT false
);

CREATE TABLE Contacts (
    ContactID serial PRIMARY KEY,
    CustomerID int NOT NULL REFERENCES Customer,
    FirstName varchar(50),
    LastName varchar(50),
    Email varchar(100),
    Phone varchar(30)
);

CREATE TABLE Orders (
    OrderID serial PRIMARY KEY,
    CustomerID int NOT NULL REFERENCES Customer,
    ContactID int REFERENCES Contacts,
    AddressID int REFERENCES Addresses,
    TypeID varchar(50),
    Description varchar(255),
    Tax float8,
    DateDue timestamp,
    DateCreated timestamp NOT NULL DEFAULT localtimestamp,
    modStateID int REFERENCES ModStates,
    UserID varchar(20) REFERENCES Users,
    CostCalculator char(1) REFERENCES CostCalculatorType
);

CREATE TABLE Jobs (
    JobID serial PRIMARY KEY,
    OrderID int REFERENCES Orders,
    Name varchar(100) NOT NULL,
    Description varchar(255),
    DateCreated timestamp NOT NULL DEFAULT localtimestamp,
    CreatedBy varchar(20)
);

CREATE TABLE Tasks (
    TaskID serial PRIMARY KEY,
    TypeID int,
    Name varchar(100) NOT NULL,
    Description varchar(255),
    PercentComplete int NOT NULL DEFAULT 0,
    DueDate timestamp,
    Hours float8,
    JobID int NOT NULL REFERENCES Jobs
);

CREATE TABLE ExpenseReports (
    Report_ID serial PRIMARY KEY,
    UserID varchar(20) NOT NULL,
    Report_Date timestamp,
    Report_SubmittedDate timestamp,
    Report_ReimbursedDate timestamp,
    XMLFileName varchar(50),
    Notes varchar(500)
);

CREATE TABLE ExpenseReportItems (
    ItemID serial PRIMARY KEY,
    Report_ID int NOT NULL REFERENCES ExpenseReports,
    DateIncurred timestamp,
    Description varchar(255),
    JobID int REFERENCES Jobs,
    TaskID int REFERENCES Tasks,
    Billable boolean,
    Amount numeric(19,4),
    Notes varchar(1000)
);

CREATE TABLE UserTaskTime (
    TimeID serial PRIMARY KEY,
    TaskID int NOT NULL REFERENCES Tasks,
    UserID varchar(20) NOT NULL,
    StartTime timestamp,
    EndTime timestamp,
    Notes varchar(1000),
    FileName varchar(50),
    ApprovedBy varchar(20),
    DateApproved timestamp
);

CREATE TABLE Suppliers (
    SupplierID serial PRIMARY KEY,
    Name varchar(100) NOT NULL,
    SubmissionType varchar(10),
    SupplierCustomerID varchar(10),
    AddressLine1 varchar(255),
    AddressLine2 varchar(255),
    City varchar(50),
    State varchar(50),
    Zip varchar(20),
    Country varchar(50)
);

CREATE TABLE Materials (
    MaterialID serial PRIMARY KEY,
    sku varchar(20) NOT NULL UNIQUE,
    Name varchar(255),
    UnitCost numeric(19,4),
    SupplierID int REFERENCES Suppliers
);

CREATE TABLE PurchaseOrder (
    PurchaseOrderID serial PRIMARY KEY,
    Type varchar(10) NOT NULL DEFAULT 'PO',
    DateCreated timestamp,
    SupplierID int REFERENCES Suppliers,
    JobID int REFERENCES Jobs,
    modStateID int REFERENCES ModStates,
    ApprovedBy varchar(20),
    DateApproved timestamp,
    DeliveryDate timestamp,
    ShippingCarrier varchar(50),
    PaymentMethod varchar(50),
    Tax float8,
    ShippingCost numeric(19,4),
    Total numeric(19,4),
    RequestedBy varchar(20)
);

CREATE TABLE POItems (
    POItemID serial PRIMARY KEY,
    PurchaseOrderID int NOT NULL REFERENCES PurchaseOrder,
    MaterialID int NOT NULL REFERENCES Materials,
    Qty int,
    RegularPrice numeric(19,4),
    Tax float8,
    JobID int REFERENCES Jobs,
    DateRequired timestamp,
    DateAvailable timestamp,
    LastChased timestamp,
    DateReceived timestamp,
    modStateID int REFERENCES ModStates
);

-- Expenses and time entry
CREATE VIEW vw_ExpenseTypesForExpenses AS SELECT ExpenseTypeDescription FROM ExpenseTypes;

CREATE VIEW vw_ExpenseReporting_Jobs AS SELECT JobID, CAST(JobID AS varchar) + ' - ' + Name AS Job FROM Jobs;

CREATE VIEW vw_ExpenseReporting_Tasks AS SELECT TaskID, Name AS TaskDetails, JobID FROM Tasks;

CREATE FUNCTION sp_TERS_Insert_ExpenseReport(UserID varchar, Report_Date timestamp, Report_SubmittedDate timestamp,
    Report_ReimbursedDate timestamp, XMLFileName varchar, Notes varchar) RETURNS int LANGUAGE sql AS $$
    INSERT INTO ExpenseReports (UserID, Report_Date, Report_SubmittedDate, Report_ReimbursedDate, XMLFileName, Notes)
    VALUES ($1, $2, $3, $4, $5, $6) RETURNING Report_ID
$$;

CREATE FUNCTION sp_TERS_Insert_NewExpenseReportItem(Report_ID int, DateIncurred timestamp, Description varchar, JobID int,
    TaskID int, Billable boolean, Amount numeric, Notes varchar) RETURNS int LANGUAGE sql AS $$
    INSERT INTO ExpenseReportItems (Report_ID, DateIncurred, Description, JobID, TaskID, Billable, Amount, Notes)
    VALUES ($1, $2, $3, $4, $5, $6, $7, $8) RETURNING ItemID
$$;

CREATE FUNCTION sp_TERS_Insert_UserTaskTime(TaskID int, UserID varchar, StartTime timestamp, EndTime timestamp, Notes varchar,
    FileName varchar, ApprovedBy varchar, DateApproved timestamp) RETURNS int LANGUAGE sql AS $$
    INSERT INTO UserTaskTime (TaskID, UserID, StartTime, EndTime, Notes, FileName, ApprovedBy, DateApproved)
    VALUES ($1, $2, $3, $4, $5, $6, $7, $8) RETURNING TimeID
$$;

-- Purchase orders: the header is stored under the number it is given.
CREATE FUNCTION sp_PO_Update_FullPurchaseOrder(PurchaseOrderID int, DateCreated timestamp, SupplierID int, JobID int,
    modStateID int, ApprovedBy varchar, DateApproved timestamp, DeliveryDate timestamp, ShippingCarrier varchar,
    PaymentMethod varchar, Tax float8, ShippingCost numeric, Total numeric, RequestedBy varchar) RETURNS void LANGUAGE sql AS $$
    INSERT INTO PurchaseOrder (PurchaseOrderID, DateCreated, SupplierID, JobID, modStateID, ApprovedBy, DateApproved,
        DeliveryDate, ShippingCarrier, PaymentMethod, Tax, ShippingCost, Total, RequestedBy)
    VALUES ($1, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12, $13, $14)
    ON CONFLICT (PurchaseOrderID) DO UPDATE SET DateCreated = $2, SupplierID = $3, JobID = $4, modStateID = $5,
        ApprovedBy = $6, DateApproved = $7, DeliveryDate = $8, ShippingCarrier = $9, PaymentMethod = $10, Tax = $11,
        ShippingCost = $12, Total = $13, RequestedBy = $14
$$;

-- The material's ID, 0 for a sku that is no material's.
CREATE FUNCTION fnc_MaterialBySku(sku varchar) RETURNS int LANGUAGE sql AS $$
    SELECT coalesce((SELECT m.MaterialID FROM Materials m WHERE m.sku = $1), 0)
$$;

CREATE FUNCTION sp_PO_Insert_POItem(PurchaseOrderID int, MaterialID int, Qty int, RegularPrice numeric, Tax float8, JobID int,
    DateRequired timestamp, LastChased timestamp, DateReceived timestamp, modStateID int) RETURNS int LANGUAGE sql AS $$
    INSERT INTO POItems (PurchaseOrderID, MaterialID, Qty, RegularPrice, Tax, JobID, DateRequired, LastChased, DateReceived, modStateID)
    VALUES ($1, $2, $3, $4, $5, $6, $7, $8, $9, $10) RETURNING POItemID
$$;

-- Order status, creator and pricing type. A missing order, or one without a state, raises.
CREATE FUNCTION sp_Orders_GetOrderStatus(OrderID int, OUT Status text) LANGUAGE plpgsql AS $$
BEGIN
    SELECT s.Description INTO Status FROM Orders o JOIN ModStates s ON s.modStateID = o.modStateID WHERE o.OrderID = $1;
    IF NOT FOUND THEN RAISE EXCEPTION 'Order % has no status', $1; END IF;
END $$;

CREATE FUNCTION sp_Orders_GetOrderCreator(OrderID int, OUT CreatorID text, OUT CreatorFullName text) LANGUAGE plpgsql AS $$
BEGIN
    SELECT u.UserID, u.FirstName + ' ' + u.LastName INTO CreatorID, CreatorFullName
    FROM Orders o JOIN Users u ON u.UserID = o.UserID WHERE o.OrderID = $1;
    IF NOT FOUND THEN RAISE EXCEPTION 'Order % has no creator', $1; END IF;
END $$;

CREATE FUNCTION sp_Orders_GetOrderPricingType(OrderID int, OUT PricingTypeID text, OUT PricingTypeDescription text) LANGUAGE plpgsql AS $$
BEGIN
    SELECT t.Type, t.Description INTO PricingTypeID, PricingTypeDescription
    FROM Orders o JOIN CostCalculatorType t ON t.Type = o.CostCalculator WHERE o.OrderID = $1;
    IF NOT FOUND THEN RAISE EXCEPTION 'Order % has no pricing type', $1; END IF;
END $$;

-- Products and order items (prices of an item are for its whole quantity)
CREATE TABLE Products (
    ProductID serial PRIMARY KEY,
    Name varchar(100) NOT NULL,
    Description varchar(255),
    CostPrice numeric(19,4),
    WholesalePrice numeric(19,4),
    RetailPrice numeric(19,4),
    LabourHours float8,
    WholesaleProfitPercentage float8,
    RetailProfitPercentage float8
);

CREATE TABLE OrderItems (
    OrderItemID serial PRIMARY KEY,
    OrderID int NOT NULL REFERENCES Orders,
    ProductID int NOT NULL REFERENCES Products,
    Quantity int NOT NULL,
    DateRequired timestamp,
    modStateID int REFERENCES ModStates,
    CostPrice numeric(19,4),
    WholesalePrice numeric(19,4),
    RetailPrice numeric(19,4)
);

-- Customer and user details
CREATE VIEW vw_customeraddresses AS
    SELECT c.CustomerID, c.CustomerName, a.AddressID, a.AddressLine1, a.AddressLine2, a.City, a.State, a.Zip, a.Country, a.IsPrimary
    FROM Customer c JOIN Addresses a ON a.CustomerID = c.CustomerID;

CREATE VIEW vw_reporting_users AS
    SELECT UserID, FirstName, LastName, FirstName + ' ' + LastName AS FullName, Email, IsSales, Active FROM Users;

CREATE VIEW vwUserLookup AS
    SELECT UserID, FirstName, LastName, FullName, Email FROM vw_reporting_users WHERE Active;

CREATE VIEW vw_SalesUsers AS
    SELECT UserID, FirstName, LastName, FullName, Email FROM vw_reporting_users WHERE Active AND IsSales;

CREATE VIEW vw_Orders_OrderLookup AS
    SELECT o.OrderID, o.Description, o.CustomerID, c.CustomerName, o.DateCreated, o.UserID
    FROM Orders o JOIN Customer c ON c.CustomerID = o.CustomerID;

-- Statistics
CREATE VIEW vw_Stats_CustomerOrderHistory AS
    SELECT c.CustomerID, c.CustomerName, o.OrderID, o.Description, o.DateCreated, s.Description AS Status
    FROM Orders o JOIN Customer c ON c.CustomerID = o.CustomerID LEFT JOIN ModStates s ON s.modStateID = o.modStateID;

CREATE VIEW vw_reporting_OrderDetails AS
    SELECT o.OrderID, o.Description, o.CustomerID, c.CustomerName, u.FirstName, u.LastName, u.FirstName + ' ' + u.LastName AS FullName,
        u.Email, o.CostCalculator, isnull(SUM(i.CostPrice), 0) AS TotalCostPrice, isnull(SUM(i.WholesalePrice), 0) AS TotalWholeSalePrice,
        isnull(SUM(i.RetailPrice), 0) AS TotalRetailPrice, o.DateCreated
    FROM Orders o JOIN Customer c ON c.CustomerID = o.CustomerID LEFT JOIN Users u ON u.UserID = o.UserID
        LEFT JOIN OrderItems i ON i.OrderID = o.OrderID
    GROUP BY o.OrderID, c.CustomerName, u.FirstName, u.LastName, u.Email;

CREATE VIEW vw_reporting_customerdetails AS
    SELECT c.CustomerID, c.CustomerName, a.AddressLine1, a.AddressLine2, a.City, a.State, a.Zip, a.Country,
        (SELECT COUNT(*) FROM Orders o WHERE o.CustomerID = c.CustomerID) AS OrderCount
    FROM Customer c LEFT JOIN Addresses a ON a.CustomerID = c.CustomerID AND a.IsPrimary;
