-- Database zc_ep: stock by item and size, read by getSizeStock.
CREATE TABLE ItemStock (
    ItemNo nvarchar(50) NOT NULL,
    SizeNo nvarchar(20) NOT NULL,
    Number int
);
