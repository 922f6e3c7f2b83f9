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

-- Furniture orders (dorvoTor): the materials each product takes, jobs and tasks, purchase orders.
CREATE TABLE ProductMaterials (
    ProductID int NOT NULL REFERENCES Products,
    MaterialID int NOT NULL REFERENCES Materials,
    Quantity int NOT NULL,
    PRIMARY KEY (ProductID, MaterialID)
);

CREATE VIEW vw_ProductCatalogItems AS
    SELECT ProductID, Name, Description, CostPrice, WholesalePrice, RetailPrice, LabourHours FROM Products;

CREATE VIEW vw_Orders_OrderItems AS
    SELECT i.OrderID, i.OrderItemID, i.ProductID, p.Name AS ProductName, i.Quantity, i.DateRequired, i.modStateID,
        i.CostPrice, i.WholesalePrice, i.RetailPrice
    FROM OrderItems i JOIN Products p ON p.ProductID = i.ProductID;

CREATE VIEW vw_orders_OrderCustomerAddress AS
    SELECT o.OrderID, c.CustomerID, c.CustomerName, a.AddressID, a.AddressLine1, a.AddressLine2, a.City, a.State, a.Zip, a.Country
    FROM Orders o JOIN Customer c ON c.CustomerID = o.CustomerID LEFT JOIN Addresses a ON a.AddressID = o.AddressID;

CREATE VIEW vw_Orders_POSupplierByOrder AS
    SELECT j.OrderID, po.PurchaseOrderID, po.Type, s.SubmissionType, s.SupplierCustomerID
    FROM PurchaseOrder po JOIN Jobs j ON j.JobID = po.JobID JOIN Suppliers s ON s.SupplierID = po.SupplierID;

CREATE VIEW vw_Orders_ItemsByPurchaseOrder AS
    SELECT pi.PurchaseOrderID, m.sku AS SKU, pi.Qty AS QTY FROM POItems pi JOIN Materials m ON m.MaterialID = pi.MaterialID;

CREATE VIEW vw_mailmerge_SupplierAddressByPurchaseOrder AS
    SELECT po.JobID, po.PurchaseOrderID, po.Type, po.DateCreated, po.DeliveryDate, s.SupplierID, s.Name AS SupplierName,
        s.AddressLine1, s.AddressLine2, s.City, s.State, s.Zip, s.Country
    FROM PurchaseOrder po JOIN Suppliers s ON s.SupplierID = po.SupplierID;

CREATE VIEW vw_mailmerge_PurchaseOrderItems AS
    SELECT po.JobID, pi.PurchaseOrderID, m.sku AS SKU, m.Name AS MaterialName, pi.Qty, pi.RegularPrice, pi.DateRequired, pi.DateAvailable
    FROM POItems pi JOIN PurchaseOrder po ON po.PurchaseOrderID = pi.PurchaseOrderID JOIN Materials m ON m.MaterialID = pi.MaterialID;

CREATE FUNCTION sp_Orders_InsertProposalHeader(TypeID varchar, Description varchar, CustomerID int, ContactID int, AddressID int,
    Tax float8, DateDue timestamp, DateCreated timestamp, modStateID int, UserID varchar, CostCalculator varchar) RETURNS int LANGUAGE sql AS $$
    INSERT INTO Orders (TypeID, Description, CustomerID, ContactID, AddressID, Tax, DateDue, DateCreated, modStateID, UserID, CostCalculator)
    VALUES ($1, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11) RETURNING OrderID
$$;

CREATE FUNCTION sp_Orders_InsertProposedOrderItems(OrderID int, ProductID int, Quantity int, DateRequired timestamp, modStateID int)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO OrderItems (OrderID, ProductID, Quantity, DateRequired, modStateID) VALUES ($1, $2, $3, $4, $5)
$$;

-- The order's job, with a task for each item: its product's labour hours for the quantity.
CREATE FUNCTION sp_CreateJobsAndTasksFromOrder(OrderID int, CurrentUser varchar) RETURNS int LANGUAGE sql AS $$
    WITH job AS (
        INSERT INTO Jobs (OrderID, Name, Description, CreatedBy)
        SELECT o.OrderID, 'Order ' + CAST(o.OrderID AS varchar), o.Description, $2 FROM Orders o WHERE o.OrderID = $1
        RETURNING JobID
    ), tasks AS (
        INSERT INTO Tasks (TypeID, Name, Description, DueDate, Hours, JobID)
        SELECT 1, p.Name, CAST(i.Quantity AS varchar) + ' x ' + p.Name, i.DateRequired, p.LabourHours * i.Quantity, job.JobID
        FROM OrderItems i JOIN Products p ON p.ProductID = i.ProductID CROSS JOIN job WHERE i.OrderID = $1
    )
    SELECT JobID FROM job
$$;

-- The job's purchase orders, one for each supplier of the order's materials; returns their count.
CREATE FUNCTION sp_MaterializeOrder(OrderID int, CurrentUser varchar, JobID int) RETURNS int LANGUAGE plpgsql AS $$
DECLARE
    pos int;
BEGIN
    INSERT INTO PurchaseOrder (Type, DateCreated, SupplierID, JobID, modStateID, RequestedBy)
    SELECT DISTINCT 'PO', localtimestamp, m.SupplierID, $3, 1, $2
    FROM OrderItems i JOIN ProductMaterials pm ON pm.ProductID = i.ProductID JOIN Materials m ON m.MaterialID = pm.MaterialID
    WHERE i.OrderID = $1 AND m.SupplierID IS NOT NULL;
    GET DIAGNOSTICS pos = ROW_COUNT;
    INSERT INTO POItems (PurchaseOrderID, MaterialID, Qty, RegularPrice, JobID, DateRequired, modStateID)
    SELECT po.PurchaseOrderID, m.MaterialID, SUM(pm.Quantity * i.Quantity), m.UnitCost, $3, MIN(i.DateRequired), 1
    FROM OrderItems i JOIN ProductMaterials pm ON pm.ProductID = i.ProductID JOIN Materials m ON m.MaterialID = pm.MaterialID
        JOIN PurchaseOrder po ON po.JobID = $3 AND po.SupplierID = m.SupplierID
    WHERE i.OrderID = $1
    GROUP BY po.PurchaseOrderID, m.MaterialID, m.UnitCost;
    RETURN pos;
END $$;

CREATE FUNCTION sp_Orders_GetRelatedJobID(OrderID int, OUT JobID int) LANGUAGE sql AS $$
    SELECT j.JobID FROM Jobs j WHERE j.OrderID = $1 ORDER BY j.JobID DESC LIMIT 1
$$;

CREATE FUNCTION sp_Orders_UpdatePOItemCost(PurchaseOrderID int, sku varchar, RegularPrice numeric, DateAvailable timestamp)
RETURNS void LANGUAGE sql AS $$
    UPDATE POItems pi SET RegularPrice = $3, DateAvailable = $4
    FROM Materials m WHERE m.MaterialID = pi.MaterialID AND pi.PurchaseOrderID = $1 AND m.sku = $2
$$;

CREATE FUNCTION sp_Orders_ConfirmOrder(OrderID int) RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE Orders o SET modStateID = 10 WHERE o.OrderID = $1;
    IF NOT FOUND THEN RAISE EXCEPTION 'Order % does not exist', $1; END IF;
    UPDATE OrderItems i SET modStateID = 10 WHERE i.OrderID = $1;
END $$;

-- An item's prices from the cost of its materials for its quantity, with the product's profit
-- percentages: the purchase orders' item prices, or the materials' own costs.
CREATE FUNCTION sp_Orders_SetOrderItemPrices(OrderID int, FromPOItems boolean) RETURNS void LANGUAGE sql AS $$
    UPDATE OrderItems i
    SET CostPrice = c.Cost,
        WholesalePrice = round(c.Cost * (1 + coalesce(p.WholesaleProfitPercentage, 0) / 100)::numeric, 4),
        RetailPrice = round(c.Cost * (1 + coalesce(p.RetailProfitPercentage, 0) / 100)::numeric, 4)
    FROM (SELECT oi.OrderItemID,
                 SUM(pm.Quantity * oi.Quantity * CASE WHEN $2 THEN pi.RegularPrice ELSE m.UnitCost END) AS Cost
          FROM OrderItems oi JOIN ProductMaterials pm ON pm.ProductID = oi.ProductID
              JOIN Materials m ON m.MaterialID = pm.MaterialID
              LEFT JOIN (POItems pi JOIN PurchaseOrder po ON po.PurchaseOrderID = pi.PurchaseOrderID
                         JOIN Jobs j ON j.JobID = po.JobID) ON j.OrderID = oi.OrderID AND pi.MaterialID = pm.MaterialID
          WHERE oi.OrderID = $1
          GROUP BY oi.OrderItemID) c, Products p
    WHERE i.OrderItemID = c.OrderItemID AND p.ProductID = i.ProductID
$$;

CREATE FUNCTION sp_Orders_UpdateOrderCost_POItemCost(OrderID int) RETURNS void LANGUAGE sql AS $$
    SELECT sp_Orders_SetOrderItemPrices($1, true)
$$;

CREATE FUNCTION sp_Orders_UpdateOrderCost_MaterialCost(OrderID int) RETURNS void LANGUAGE sql AS $$
    SELECT sp_Orders_SetOrderItemPrices($1, false)
$$;
