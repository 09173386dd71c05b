-- Seed of the example's database, loaded by the SQL Server stand-in at each start.
CREATE TABLE People (Id INTEGER PRIMARY KEY, Name TEXT NOT NULL, City TEXT NOT NULL);
INSERT INTO People (Id, Name, City) VALUES
 (1, 'Victor Hughes', 'Leeds'), (2, 'Mei Lin', 'Bristol'), (3, 'Oscar Reyes', 'York'), (4, 'Priya Shah', 'Leeds'),
 (5, 'Joanne Carter', 'Bath'), (6, 'Tom Walsh', 'Derby'), (7, 'Hannah Price', 'York'), (8, 'Luis Ortega', 'Bristol'),
 (9, 'Greta Olsen', 'Bath'), (10, 'Ravi Patel', 'Derby'), (11, 'Sofia Rossi', 'Leeds'), (12, 'Ben Cole', 'York'),
 (13, 'Nadia Karim', 'Bath'), (14, 'Eric Stone', 'Bristol'), (15, 'ANNIKA Berg', 'Derby'), (16, 'Paul Young', 'Leeds'),
 (17, 'Lena Fischer', 'York'), (18, 'Omar Haddad', 'Bath'), (19, 'Iris Moreau', 'Bristol'), (20, 'Jack Doyle', 'Derby'),
 (21, 'Kate Byrne', 'Leeds'), (22, 'Yusuf Demir', 'York'), (23, 'Zoe Grant', 'Bath');
CREATE TABLE Categories (CategoryId INTEGER PRIMARY KEY, CategoryName TEXT NOT NULL);
INSERT INTO Categories VALUES (1, 'Fruit'), (2, 'Vegetables'), (3, 'Bread');
CREATE TABLE Products (ProductId INTEGER PRIMARY KEY, CategoryId INTEGER NOT NULL, ProductName TEXT NOT NULL);
INSERT INTO Products VALUES (1, 1, 'Apple'), (2, 1, 'Pear'), (3, 2, 'Carrot'), (4, 2, 'Leek'), (5, 2, 'Onion'), (6, 3, 'Rye loaf');
