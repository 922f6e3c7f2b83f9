-- FabSupplier: the supplier's items, customers and material orders (PostgreSQL; each stored
-- procedure is a function of the same name and parameter names).

CREATE TABLE Items (
    sku varchar(50) PRIMARY KEY,
    Name varchar(255),
    Description varchar(255),
    UnitCost numeric(19,4),
    StockAmount numeric(18,0),
    NextDeliveryDate timestamp
);

CREATE TABLE Customers (
    CustomerID varchar(10) PRIMARY KEY,
    CompanyName varchar(255) NOT NULL
);

CREATE TABLE Addresses (
    AddressID serial PRIMARY KEY,
    CustomerID varchar(10) NOT NULL REFERENCES Customers,
    AddressLine1 varchar(255),
    AddressLine2 varchar(255),
    City varchar(50),
    State varchar(50),
    Zip varchar(20),
    Country varchar(50),
    IsDefault boolean NOT NULL DEFAULT false
);

CREATE TABLE OrderStates (
    OrderStateID char(1) PRIMARY KEY,
    Description varchar(50) NOT NULL
);
INSERT INTO OrderStates VALUES ('P', 'Placed'), ('C', 'Confirmed');

CREATE TABLE MaterialOrders (
    OrderID serial PRIMARY KEY,
    CustomerID varchar(10) NOT NULL REFERENCES Customers,
    AddressID int NOT NULL REFERENCES Addresses,
    OrderState char(1) NOT NULL REFERENCES OrderStates,
    RelatedCustOrderID varchar(10),
    DateCreated timestamp NOT NULL DEFAULT localtimestamp
);

CREATE TABLE MaterialOrderItems (
    OrderID int NOT NULL REFERENCES MaterialOrders,
    ItemSKU varchar(50) NOT NULL REFERENCES Items,
    Quantity int NOT NULL,
    UnitCost numeric(19,4),
    DateAvailable timestamp,
    PRIMARY KEY (OrderID, ItemSKU)
);

CREATE VIEW vw_Materials AS
    SELECT sku, Name, Description, UnitCost, StockAmount, NextDeliveryDate FROM Items;

-- The customer's default address, else its first; 0 when it has none.
CREATE FUNCTION sp_GetDefaultCustomerAddress(CustomerID varchar) RETURNS int LANGUAGE sql AS $$
    SELECT coalesce((SELECT a.AddressID FROM Addresses a WHERE a.CustomerID = $1
                     ORDER BY a.IsDefault DESC, a.AddressID LIMIT 1), 0)
$$;

CREATE FUNCTION sp_Insert_MaterialOrder(CustomerID varchar, OrderState varchar, AddressID int, RelatedOrderID varchar)
RETURNS int LANGUAGE sql AS $$
    INSERT INTO MaterialOrders (CustomerID, OrderState, AddressID, RelatedCustOrderID)
    VALUES ($1, $2, $3, $4) RETURNING OrderID
$$;

-- The supplier's order number for a customer's own order number (its latest such order).
CREATE FUNCTION sp_GetInternalOrderNumber(CustomerID varchar, CustomerOrderNumber varchar) RETURNS int LANGUAGE sql AS $$
    SELECT coalesce((SELECT o.OrderID FROM MaterialOrders o WHERE o.CustomerID = $1 AND o.RelatedCustOrderID = $2
                     ORDER BY o.OrderID DESC LIMIT 1), 0)
$$;

CREATE FUNCTION sp_DecrementStockCount(sku varchar, qty int) RETURNS void LANGUAGE sql AS $$
    UPDATE Items SET StockAmount = StockAmount - $2 WHERE Items.sku = $1
$$;

CREATE FUNCTION sp_Insert_MaterialOrderItem(OrderID int, ItemSKU varchar, Quantity int, UnitCost numeric, DateAvailable timestamp)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO MaterialOrderItems (OrderID, ItemSKU, Quantity, UnitCost, DateAvailable) VALUES ($1, $2, $3, $4, $5)
$$;

CREATE FUNCTION sp_Update_MaterialOrderItem(OrderID int, ItemSKU varchar, Quantity int, UnitCost numeric, DateAvailable timestamp)
RETURNS void LANGUAGE sql AS $$
    UPDATE MaterialOrderItems i SET Quantity = $3, UnitCost = $4, DateAvailable = $5
    WHERE i.OrderID = $1 AND i.ItemSKU = $2
$$;

-- Placed to Confirmed, whatever the order's state was.
CREATE FUNCTION sp_ConfirmOrder(CustomerID varchar, CustOrderNum varchar) RETURNS void LANGUAGE sql AS $$
    UPDATE MaterialOrders o SET OrderState = 'C' WHERE o.CustomerID = $1 AND o.RelatedCustOrderID = $2
$$;

CREATE FUNCTION sp_IncreaseAllItemCostsByPcent(Percentage float8) RETURNS void LANGUAGE sql AS $$
    UPDATE Items SET UnitCost = round(UnitCost * (1 + $1 / 100)::numeric, 4)
$$;

CREATE FUNCTION sp_DecreaseAllItemCostsByPcent(Percentage float8) RETURNS void LANGUAGE sql AS $$
    UPDATE Items SET UnitCost = round(UnitCost * (1 - $1 / 100)::numeric, 4)
$$;
