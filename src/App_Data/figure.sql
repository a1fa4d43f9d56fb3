-- Database figure: the mini program's users, linked to a card by linkCard.
CREATE TABLE C_user (
    id int IDENTITY(1,1) PRIMARY KEY,
    username nvarchar(50)
);
