// Starts the album in the iframe page once the slide show script is in.
SlideShow.start(SPA_BASE);
